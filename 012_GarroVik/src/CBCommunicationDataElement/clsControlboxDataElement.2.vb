' Turns raw byte arrays read from a control box into display text, and wraps fault-log entries as
' such data elements. Assigning RawData stores the bytes and reparses at once. Parsing builds a
' decimal dump of the bytes, then either hands them to a full-replace delegate or fills the
' pattern: first `{i}` placeholders, then range placeholders `{start+len}` with optional `H`
' (hex), `R<count>` (repeat) and attached `[[...]]` formulas evaluated by the shared formula
' engine. FormattedValue then picks a hex dump, the formatted text or the decimal dump. The fault
' classes read a fault number from the first bytes, build the element and assign RawData last, so
' the pattern, delegates and flags must already be set when the bytes arrive.
Imports Garrovik.Communication
Imports Garrovik.Communication.CBCommunicationDataElement
Imports System.ComponentModel
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports System.Globalization

Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Base class for control box data elements. It holds the pattern, flags and delegates that
    ''' parseData reads, and caches the last parse result. Clone is a shallow MemberwiseClone, so a
    ''' copy shares the same byte array and delegate instances with the original.
    ''' </summary>
    Public MustInherit Class clsControlboxDataElement
        Implements ICloneable
        Implements IDataElement
#Region "Backing Fields"
        Friend oSortingField As Object = Nothing
        ''' <summary>
        ''' When True, FormattedValue returns the hex dump instead of the parsed text. parseData
        ''' also sets this itself when the full-replace delegate throws.
        ''' </summary>
        Friend bPrintRawData As Boolean = False
        Friend bHexOutput As Boolean = False
        Friend bReadOnly As Boolean = True
        Friend dFullReplaceDelegate As IDataElement.delegateFullReplace
        Friend dValueReplaceDelegate As IDataElement.delegateValueReplace
        ''' <summary>
        ''' Written only through the RawData setter, which reparses, so the cached strings below
        ''' always match the last bytes assigned that way.
        ''' </summary>
        Friend btarRawData() As Byte
        ''' <summary>
        ''' Decimal values of every byte separated by single spaces, rebuilt on every parse; it
        ''' stays empty when the bytes are Nothing.
        ''' </summary>
        Friend strNonParsedValues As String = ""
        ''' <summary>
        ''' Cached result of the last instance parse. Changing pattern, delegates or flags later
        ''' does not refresh it until RawData is assigned again.
        ''' </summary>
        Friend strFormattedValues As String = ""
        ''' <summary>
        ''' Format pattern with `{i}` and `{start+len}` placeholders, optional `[!]` prefix and
        ''' `[[...]]` formula blocks. An empty pattern yields an empty parse result.
        ''' </summary>
        Friend strPattern As String
        Friend intLength As Int32
        Friend bSignedDataValue As Boolean = False
        ''' <summary>
        ''' When the whole result (or, with the inner-repeat flag, one repeat iteration) equals this
        ''' text exactly, it is replaced by _strCompareResultText. In repeat mode `***` in both
        ''' texts stands for the 1-based iteration number.
        ''' </summary>
        Friend _strComparePattern As String = ""
        Friend _strCompareResultText As String = ""
        Friend _bVisibleByCustomer As Boolean = False
        Friend _bComparePatternForInnerRepeat As Boolean = False
        ''' <summary>
        ''' Put before every byte in RawDataString, including the first one.
        ''' </summary>
        Friend strRawDataDelimiter As String = " "
        Friend strRawDataPrefix As String = ""

#End Region
        ''' <summary>
        ''' Fetches the shared formula engine on every access; all `[[...]]` and `[!]` formulas are
        ''' evaluated through it.
        ''' </summary>
        Friend ReadOnly Property CalcEngine As clsFormulaEngine
            Get
                Return clsFormulaEngine.getInstance
            End Get
        End Property
        Public Overridable ReadOnly Property FormatPattern As String Implements IDataElement.FormatPattern
            Get
                Return strPattern
            End Get
        End Property
        Public Overridable ReadOnly Property IsVisibleByCustomer As Boolean Implements IDataElement.IsVisibleByCustomer
            Get
                Return Me._bVisibleByCustomer
            End Get
        End Property
        Public Overridable ReadOnly Property IsReadOnly As Boolean Implements IDataElement.IsReadOnly
            Get
                Return Me.bReadOnly
            End Get
        End Property
        Public Overridable ReadOnly Property FullReplaceDelegate As IDataElement.delegateFullReplace Implements IDataElement.FullReplaceDelegate
            Get
                Return Me.dFullReplaceDelegate
            End Get
        End Property
        Public Overridable ReadOnly Property ValueReplaceDelegate As IDataElement.delegateValueReplace Implements IDataElement.ValueReplaceDelegate
            Get
                Return Me.dValueReplaceDelegate
            End Get
        End Property
        ''' <summary>
        ''' The setter parses immediately with the current Signed, HexOutput, pattern and delegates,
        ''' so those must be set before the bytes are assigned.
        ''' </summary>
        Public Overridable Property RawData As Byte() Implements IDataElement.RawData
            Get
                Return btarRawData
            End Get
            Set(value As Byte())
                btarRawData = value
                parseData(btarRawData)
            End Set
        End Property
        Public Overridable Property HexOutput As Boolean Implements IDataElement.HexOutput
            Get
                Return bHexOutput
            End Get
            Set(value As Boolean)
                bHexOutput = value
            End Set
        End Property
        Public Overridable Property Length As Int32 Implements IDataElement.Length
            Get
                Return intLength
            End Get
            Set(value As Int32)
                intLength = value
            End Set
        End Property
        Public Overridable Property Signed As Boolean Implements IDataElement.Signed
            Get
                Return bSignedDataValue
            End Get
            Set(value As Boolean)
                bSignedDataValue = value
            End Set
        End Property
        Public Overridable Property PrintRawData As Boolean Implements IDataElement.PrintRawData
            Get
                Return bPrintRawData
            End Get
            Set(value As Boolean)
                bPrintRawData = value
            End Set
        End Property
        Public Overridable Property RawDataDelimiter As String Implements IDataElement.RawDataDelimiter
            Get
                Return strRawDataDelimiter
            End Get
            Set(value As String)
                strRawDataDelimiter = value
            End Set
        End Property
        Public Overridable Property RawDataPrefix As String Implements IDataElement.RawDataPrefix
            Get
                Return strRawDataPrefix
            End Get
            Set(value As String)
                strRawDataPrefix = value
            End Set
        End Property
        ''' <summary>
        ''' Hex dump of the bytes: prefix, then delimiter plus two uppercase hex digits per byte.
        ''' Example: prefix "", delimiter " ", bytes {10, 255} give " 0A FF", with a leading
        ''' delimiter.
        ''' </summary>
        Public Overridable ReadOnly Property RawDataString As String Implements IDataElement.RawDataString
            Get
                Dim sRawDataString As String = ""
                sRawDataString = strRawDataPrefix
                For i As Int32 = 0 To btarRawData.Length() - 1 Step 1
                    sRawDataString = sRawDataString & Me.RawDataDelimiter & Format(btarRawData(i), "X2")
                Next
                Return sRawDataString
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String Implements IDataElement.Name
            Get
                ' Base elements have no name; the fault element overrides this.
                Return ""
            End Get
        End Property
        Public Overridable Property SortingField As Object Implements IDataElement.SortingField
            Get
                Return oSortingField
            End Get
            Set(value As Object)
                oSortingField = value
            End Set
        End Property
        ''' <summary>
        ''' PrintRawData wins over everything else. Otherwise the parsed text is used only if it is
        ''' non-empty and there was a pattern or full-replace delegate to produce it; if not, the
        ''' decimal dump is shown.
        ''' </summary>
        Public Overridable ReadOnly Property FormattedValue As String Implements IDataElement.FormattedValue
            Get
                If PrintRawData Then
                    Return RawDataString
                Else
                    If strFormattedValues <> "" AndAlso (strPattern <> "" OrElse Not Me.FullReplaceDelegate Is Nothing) Then
                        Return strFormattedValues
                    Else
                        ' Example: Length 2, no pattern, bytes {1, 2} give "#NonParsed: 1 2". With
                        ' Length 1 or less the prefix is left off.
                        Return CStr(IIf(Length > 1, "#NonParsed: ", "")) & strNonParsedValues
                    End If
                End If
            End Get
        End Property
        Public Overridable ReadOnly Property NonParsedValue As String Implements IDataElement.NonParsedValue
            Get
                Return strNonParsedValues
            End Get
        End Property
        ''' <summary>
        ''' Instance entry point: parses with this element's own settings, stores the result in
        ''' strFormattedValues and rebuilds strNonParsedValues through the ByRef argument.
        ''' </summary>
        Friend Sub parseData(ByVal btarCBIDData() As Byte)
            Me.strFormattedValues = parseData(btarCBIDData, Me.strPattern, Me.strNonParsedValues, Me._strComparePattern, Me._strCompareResultText, Me._bComparePatternForInnerRepeat, Me.Signed, Me.HexOutput, Me.FullReplaceDelegate, Me.ValueReplaceDelegate)
        End Sub
        ''' <summary>
        ''' Core formatter, also called recursively for `?` placeholders. Its only side effects are
        ''' writing sNonParsedValues and, on a failing full-replace delegate, setting PrintRawData.
        ''' It returns the text. Compare-pattern matching and trailing-CRLF removal at the end apply
        ''' to every path except the full-replace delegate's Return.
        ''' </summary>
        Friend Function parseData(ByVal btarCBIDData() As Byte, ByVal sPattern As String, ByRef sNonParsedValues As String, ByVal sComparePattern As String, ByVal sCompareResultText As String, ByVal bComparePatternForInnerRepeat As Boolean, ByVal bSignedDataValue As Boolean, ByVal bHexOutput As Boolean, Optional ByVal dFullReplaceDelegate As IDataElement.delegateFullReplace = Nothing, Optional ByVal dValueReplaceDelegate As IDataElement.delegateValueReplace = Nothing) As String
            Dim sFormattedData As String = ""
            sNonParsedValues = ""

            ' For Nothing the result is "N/A (Flt)" and the decimal dump stays empty.
            If Not btarCBIDData Is Nothing Then
                Dim bIsFirstValue = True
                ' Example: bytes {18, 5} give the dump "18 5".
                For Each byteCBIDData In btarCBIDData
                    sNonParsedValues = sNonParsedValues & CStr(IIf(bIsFirstValue, "", " ")) & byteCBIDData.ToString
                    bIsFirstValue = False
                Next
                ' A full-replace delegate takes over completely: the pattern is ignored and its
                ' return value goes straight back to the caller.
                If Not dFullReplaceDelegate Is Nothing Then
                    Try
                        Return dFullReplaceDelegate(btarCBIDData)
                    Catch ex As Exception
                        'something went wrong within the execution of the full replace method
                        Me.PrintRawData = True
                        ' On failure the raw pattern text is returned, and PrintRawData is
                        ' switched on so FormattedValue shows the hex dump instead.
                        Return sPattern
                    End Try
                Else
                    If sPattern <> "" Then
                        sFormattedData = sPattern
                        ' First pass: each literal `{i}` for i within the array becomes byte i, in
                        ' decimal or through the value delegate. Example: pattern "V{0}.{1}" with
                        ' bytes {2, 7} gives "V2.7".
                        For i As Integer = 0 To btarCBIDData.Length - 1 Step 1
                            If dValueReplaceDelegate Is Nothing Then
                                sFormattedData = sFormattedData.Replace("{" & i.ToString & "}", btarCBIDData(i).ToString)
                            Else
                                sFormattedData = sFormattedData.Replace("{" & i.ToString & "}", dValueReplaceDelegate(btarCBIDData(i)))
                            End If
                        Next

                        ' State for the range-placeholder pass. The loop variables persist across
                        ' passes of the outer While, and bIsLoop is reset only when a repeat
                        ' finishes.
                        Dim intRangeStart As Integer = -1
                        Dim intRangeEnd As Integer = -1
                        Dim intFormatStop As Integer = -1
                        Dim sWorkingString As String = ""
                        Dim sDataFormat As String = ""
                        Dim intIntroducerStart As Integer = -1
                        Dim intIntroducerEnd As Integer = -1
                        Dim bIsLoop As Boolean = False
                        Dim intLoopCounter As Integer = 0
                        Dim intLoopCount As Integer = 0
                        Dim sLoopString As String = ""
                        Dim sLoopSource As String = ""
                        Dim bInvertResult = False
                        Dim bHexOutputInternal = False
                        Dim bIsNotPrintable = False

                        Try
                            ' A `[!]` prefix marks the whole result as one formula. It is stripped
                            ' here and the text is evaluated after all placeholders are filled.
                            If sFormattedData.StartsWith("[!]") Then
                                bIsNotPrintable = True
                                sFormattedData = sFormattedData.Remove(0, 3)
                            End If
                            ' Each pass resolves one range placeholder, located by the first "+",
                            ' "{" and "}" in the text. sWorkingString keeps the text from before
                            ' the pass, and the Catch below returns it as the result.
                            While sFormattedData.Contains("+") Or sWorkingString = sFormattedData
                                sWorkingString = sFormattedData
                                intRangeStart = sFormattedData.IndexOf("+")
                                intFormatStop = sFormattedData.IndexOf("{")
                                intRangeEnd = sFormattedData.IndexOf("}")
                                Dim intStart As Integer = 0
                                Dim intLen As Integer = 0
                                Dim sStart As String = "0"
                                Dim sLen As String = "0"
                                ' An "R" inside the braces marks a repeat, and the digits after it
                                ' up to "}" are the count. Example: "{0+1R4}" has "{" at 0, "+" at
                                ' 2, "R" at 4 and "}" at 6, so the count is "4".
                                If sFormattedData.Substring(intFormatStop, intRangeEnd - intFormatStop + 1).IndexOf("R") >= 0 Then
                                    bIsLoop = True
                                    intLoopCounter = intFormatStop + sFormattedData.Substring(intFormatStop, intRangeEnd - intFormatStop + 1).IndexOf("R")
                                    intLoopCount = CInt(sFormattedData.Substring(intLoopCounter + 1, intRangeEnd - intLoopCounter - 1))
                                End If
                                ' An "H" inside the braces asks for "0x" hex output. The start
                                ' number is read one character later, so the H must directly
                                ' follow "{". Example: "{H2+1}" yields start "2".
                                bHexOutputInternal = sFormattedData.Substring(intFormatStop, intRangeEnd - intFormatStop + 1).IndexOf("H") >= 0
                                If Not bHexOutputInternal Then
                                    sStart = sFormattedData.Substring(intFormatStop + 1, intRangeStart - intFormatStop - 1)
                                Else
                                    sStart = sFormattedData.Substring(intFormatStop + 1 + 1, intRangeStart - intFormatStop - 1 - 1)
                                End If
                                If Not bIsLoop Then
                                    ' The number after "+" is the byte count minus one. Example:
                                    ' "{3+1}" reads two bytes starting at index 3. With a repeat,
                                    ' it ends at the "R" rather than at "}".
                                    sLen = sFormattedData.Substring(intRangeStart + 1, intRangeEnd - intRangeStart - 1)
                                Else
                                    sLen = sFormattedData.Substring(intRangeStart + 1, intLoopCounter - intRangeStart - 1)
                                End If
                                ' A "?" as start or length leaves both at 0 and switches on
                                ' recursive handling of an attached formula, which is then parsed
                                ' as a pattern of its own.
                                If sStart <> "?" AndAlso sLen <> "?" Then
                                    intStart = CInt(sStart)
                                    intLen = CInt(sLen)
                                    bInvertResult = False
                                Else
                                    bInvertResult = True
                                End If
                                Dim intLoop As Integer = 0
                                ' Empty chunk buffer, filled only in repeat mode with the bytes of
                                ' the current iteration, so inner formula placeholders can address
                                ' offsets within that chunk.
                                Dim btarInnerArrayData(0 To -1) As Byte
                                Do
                                    Dim iValue As Int64 = 0
                                    Dim sNewValue As String = ""
                                    intLoop += 1
                                    ' Only spans of one to four bytes that lie inside the array
                                    ' are converted, signed or unsigned per the flag. Anything
                                    ' else, or a conversion exception, yields -1.
                                    If intLen + 1 <= 4 And clsConvert.checkByteLimits(btarCBIDData, intStart, intLen + 1) Then
                                        Try
                                            If bSignedDataValue Then
                                                iValue = clsConvert.convertByteArray2Int(btarCBIDData, intStart, intLen + 1, False)
                                            Else
                                                iValue = clsConvert.convertByteArray2UInt(btarCBIDData, intStart, intLen + 1, False)
                                            End If
                                        Catch ex As Exception
                                            iValue = -1
                                        End Try
                                    Else
                                        iValue = -1
                                    End If
                                    If bIsLoop Then
                                        ' Copies the current chunk (intLen+1 bytes from intStart)
                                        ' for the inner placeholder lookups in the formula.
                                        ReDim btarInnerArrayData(0 To intLen)
                                        Array.Copy(btarCBIDData, intStart, btarInnerArrayData, 0, intLen + 1)
                                    End If
                                    sNewValue = iValue.ToString
                                    ' A formula belongs to the placeholder only when "[[" starts
                                    ' right after its closing "}". Otherwise the value is inserted
                                    ' as is.
                                    intIntroducerStart = sFormattedData.IndexOf("[[")
                                    intIntroducerEnd = sFormattedData.IndexOf("]]")
                                    'If we have found a introducer start and the stop is right after we may have an formula directly following the data we just identified.
                                    If intRangeEnd + 1 = intIntroducerStart Then
                                        If bIsLoop Then
                                            ' Saves the text with the formula block still in it,
                                            ' because the block is removed below and each repeat
                                            ' iteration needs it again.
                                            sLoopSource = sFormattedData
                                        End If
                                        sLoopString = sFormattedData.Substring(intIntroducerStart + 2, intIntroducerEnd - intIntroducerStart - 2)
                                        ' Cuts the whole "[[...]]" block, both bracket pairs
                                        ' included, out of the text. Its inner content is kept in
                                        ' sLoopString.
                                        sFormattedData = sFormattedData.Remove(intIntroducerStart, intIntroducerEnd - intIntroducerStart + 2)
                                        ' A formula containing "??" uses it as the slot for the
                                        ' value. In repeat mode, placeholders inside the formula
                                        ' are first resolved against the current chunk.
                                        If sLoopString.IndexOf("??") > -1 Then
                                            If bIsLoop Then
                                                Dim sLastLoopString As String = ""
                                                Dim intAOffsetStart As Integer = -1
                                                Dim intAOffsetEnd As Integer = -1
                                                Dim intALength As Integer = -1
                                                Dim intAValueStartIndex As Integer = -1
                                                ' Resolves each `{a+b}` inside the formula against
                                                ' the chunk. The loop ends once no complete
                                                ' placeholder remains and the text changed in the
                                                ' last pass.
                                                While (sLoopString.Contains("{") AndAlso sLoopString.Contains("+") AndAlso sLoopString.Contains("}")) Or sLastLoopString = sLoopString
                                                    sLastLoopString = sLoopString
                                                    intAOffsetStart = sLoopString.IndexOf("{")
                                                    intAValueStartIndex = sLoopString.IndexOf("+", intAOffsetStart)
                                                    intAOffsetEnd = sLoopString.IndexOf("}", intAValueStartIndex)
                                                    Dim intArrayOffset As Integer = 0
                                                    Dim intArrayLength As Integer = 0
                                                    intALength = CInt(sLoopString.Substring(intAOffsetStart + 1, intAValueStartIndex - intAOffsetStart))
                                                    Dim intAOffset As Int32 = CInt(sLoopString.Substring(intAValueStartIndex + 1, intAOffsetEnd - intAValueStartIndex - 1))
                                                    ' Despite the variable names, the number before "+"
                                                    ' becomes the offset into the chunk and the number
                                                    ' after "+" the byte count minus one.
                                                    intArrayOffset = intALength
                                                    intArrayLength = intAOffset
                                                    If clsConvert.checkByteLimits(btarInnerArrayData, intArrayOffset, intArrayLength + 1) Then
                                                        Try
                                                            If bSignedDataValue Then
                                                                iValue = clsConvert.convertByteArray2Int(btarInnerArrayData, intArrayOffset, intArrayLength + 1, False)
                                                            Else
                                                                iValue = clsConvert.convertByteArray2UInt(btarInnerArrayData, intArrayOffset, intArrayLength + 1, False)
                                                            End If
                                                        Catch ex As Exception
                                                            iValue = -1
                                                        End Try
                                                    Else
                                                        iValue = -1
                                                    End If
                                                    If dValueReplaceDelegate Is Nothing Then
                                                        sNewValue = iValue.ToString
                                                    Else
                                                        ' Delegate results are wrapped in double quotes so
                                                        ' the formula engine receives them as text.
                                                        sNewValue = """" & dValueReplaceDelegate(iValue) & """"
                                                    End If
                                                    If bHexOutputInternal Then
                                                        Dim sTempValue = sNewValue
                                                        Try
                                                            sNewValue = "0x" & Hex(sNewValue).PadLeft(2, "0")
                                                        Catch ex As Exception
                                                            sNewValue = sTempValue
                                                        End Try
                                                    End If
                                                    ' The replaced span starts two characters before
                                                    ' "{", so the two characters in front of each inner
                                                    ' placeholder are consumed along with it. Replace
                                                    ' swaps every occurrence of that exact span.
                                                    intAOffsetStart -= 2
                                                    sLoopString = sLoopString.Replace(sLoopString.Substring(intAOffsetStart, intAOffsetEnd - intAOffsetStart + 1), sNewValue)
                                                End While
                                            End If
                                            ' The "??" slot gets the last value computed, and the
                                            ' finished formula is evaluated by the engine.
                                            sLoopString = sLoopString.Replace("??", sNewValue)
                                            sNewValue = CalcEngine.calcFormulaEngine(sLoopString)
                                        ElseIf bInvertResult Then
                                            ' With "?" the formula text is treated as a full
                                            ' pattern over the whole byte array, and the filled
                                            ' result is then evaluated as a formula.
                                            sNewValue = parseData(btarCBIDData, sLoopString, sNonParsedValues, sComparePattern, sCompareResultText, bComparePatternForInnerRepeat, bSignedDataValue, bHexOutput, dFullReplaceDelegate, dValueReplaceDelegate)
                                            sNewValue = CalcEngine.calcFormulaEngine(sNewValue)
                                        Else
                                            ' The value is put in front of the formula text.
                                            ' Example: value 250 with "[[/10]]" evaluates "250/10"
                                            ' and formats 25 as "  25.000": width 8, three
                                            ' decimals, separators of the current culture.
                                            sNewValue = String.Format("{0,8:N3}", CSng(CalcEngine.calcFormulaEngine(iValue & sLoopString)))
                                        End If
                                    Else
                                        If dValueReplaceDelegate Is Nothing Then
                                            sNewValue = iValue.ToString
                                        Else
                                            sNewValue = dValueReplaceDelegate(iValue)
                                        End If
                                    End If
                                    ' Hex is applied when either the instance flag or the
                                    ' placeholder's H is set, and only H adds "0x". Example: "10"
                                    ' becomes "0A" or "0x0A". Text that Hex cannot convert keeps
                                    ' its decimal form.
                                    If bHexOutput Or bHexOutputInternal Then
                                        Dim sTempValue = sNewValue
                                        Try
                                            sNewValue = CStr(IIf(bHexOutputInternal, "0x", "")) & Hex(sNewValue).PadLeft(2, "0")
                                        Catch ex As Exception
                                            sNewValue = sTempValue
                                        End Try
                                    End If
                                    If bIsLoop Then
                                        ' Moves to the next chunk, which starts intLen+1 bytes
                                        ' further on.
                                        intStart += intLen + 1
                                        ' A "#VALUE!" formula result ends the repeat without
                                        ' appending anything for that iteration.
                                        If sNewValue.ToUpper <> "#VALUE!" Then
                                            sNewValue = sNewValue.Replace("***", intLoop.ToString)
                                            ' With per-iteration comparison, an iteration whose
                                            ' text equals the compare pattern, after the `***`
                                            ' number is filled in, is replaced by the result text.
                                            If bComparePatternForInnerRepeat AndAlso sNewValue = sComparePattern.Replace("***", intLoop.ToString) Then
                                                sNewValue = sCompareResultText.Replace("***", intLoop.ToString)
                                            End If
                                            sDataFormat &= sNewValue
                                        Else
                                            bIsLoop = False
                                        End If
                                        ' The repeat stops on the count, on "#VALUE!", or when the
                                        ' next chunk would run past the array. Example: 6 bytes
                                        ' with "{0+1R5}" stop after 3 iterations, because intStart
                                        ' reaches 6 and 6+2 > 6.
                                        If Not bIsLoop Or intStart + intLen + 1 > btarCBIDData.Length() Or intLoop >= intLoopCount Then
                                            bIsLoop = False
                                            ' The whole placeholder text is replaced by the
                                            ' concatenated iteration results. Replace also hits
                                            ' identical placeholder text elsewhere in the string.
                                            sFormattedData = sFormattedData.Replace(sFormattedData.Substring(intFormatStop, intRangeEnd - intFormatStop + 1), sDataFormat)
                                            sDataFormat = ""
                                        Else
                                            ' Restores the text saved before the formula block was
                                            ' cut out, so the next iteration finds the same
                                            ' placeholder and formula again.
                                            sFormattedData = sLoopSource
                                        End If
                                    Else
                                        ' A single value replaces the placeholder span at its
                                        ' exact position.
                                        sFormattedData = sFormattedData.Remove(intFormatStop, intRangeEnd - intFormatStop + 1)
                                        sFormattedData = sFormattedData.Insert(intFormatStop, sNewValue)
                                    End If
                                Loop While bIsLoop
                            End While
                            ' For `[!]` patterns the "[[" and "]]" markers are dropped and the
                            ' filled text is evaluated as one formula.
                            If bIsNotPrintable Then
                                sFormattedData = sFormattedData.Replace("[[", "").Replace("]]", "")
                                sFormattedData = CalcEngine.calcFormulaEngine(sFormattedData)
                            End If
                        Catch ex As Exception
                            ' Any parsing failure falls back to the text as it was at the start of
                            ' the failing pass, so substitutions from earlier passes are kept.
                            sFormattedData = sWorkingString
                        End Try
                    End If
                End If
            Else
                sFormattedData = "N/A (Flt)"
            End If
            ' Whole-result comparison runs only when per-iteration comparison is off, and it needs
            ' an exact, non-empty match.
            If sFormattedData <> "" And (Not bComparePatternForInnerRepeat And sFormattedData = sComparePattern) Then
                sFormattedData = sCompareResultText
            End If
            ' Removes a single trailing CRLF.
            If sFormattedData.EndsWith(vbCrLf) Then
                sFormattedData = sFormattedData.Remove(sFormattedData.Length - 2)
            End If
            Return sFormattedData
        End Function
        ''' <summary>
        ''' Shallow copy; RawData and the delegates stay shared between the copy and the original.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class
    ''' <summary>
    ''' Shared helpers for filtering fault entries and building fault-entry elements.
    ''' </summary>
    Public MustInherit Class clsControlboxFaultEntryAbstract
        Inherits clsFaultEntryAbstract
        ''' <summary>
        ''' Returns a new list and leaves the input untouched. Because And binds tighter than Or, an
        ''' entry passes when security is ignored, the member is logged on, or the entry is visible
        ''' by customer. Entries without RawData are always dropped.
        ''' </summary>
        Public Shared Function parseFaultEntriesData(ByVal lstFaultEntries As List(Of IDataElement), ByVal bIgnoreSecurity As Boolean, ByVal bIsLDMemberLoggedOn As Boolean) As List(Of IDataElement)
            Dim lstFilteredFaultEntries As New List(Of IDataElement)
            For Each oFaultEntry As IDataElement In lstFaultEntries
                If (bIgnoreSecurity Or bIsLDMemberLoggedOn Or (Not bIsLDMemberLoggedOn) And oFaultEntry.IsVisibleByCustomer) Then
                    If Not oFaultEntry.RawData Is Nothing Then
                        lstFilteredFaultEntries.Add(oFaultEntry)
                    End If
                End If
            Next
            Return lstFilteredFaultEntries
        End Function
        ''' <summary>
        ''' Builds the placeholder "no faults" element: entry and fault numbers -1, version 0.0.0,
        ''' length 0, read-only and visible. Its pattern has no placeholders, so it stays literal
        ''' once parsed.
        ''' </summary>
        Public Shared Function createNoFaultFaultEntryDiagElement(ByVal oFWPlatform As enFirmwarePlatform) As IFaultElement
            Return New clsControlboxFaultEntryDataElement(oFWPlatform, -1, -1, New Version(0, 0, 0), 0, True, Nothing, "No faults logged!", "", "", True)
        End Function
        ''' <summary>
        ''' Appends the device on a new line. An empty identifier falls back to the plain message.
        ''' </summary>
        Public Shared Function createNoFaultFaultEntryDiagElement(ByVal oFWPlatform As enFirmwarePlatform, ByVal sDeviceID As String) As IFaultElement
            If sDeviceID <> String.Empty Then
                Return New clsControlboxFaultEntryDataElement(oFWPlatform, -1, -1, New Version(0, 0, 0), 0, True, Nothing, "No faults logged!" & vbCrLf & "(Device: " & sDeviceID & ")", "", "", True)
            Else
                Return createNoFaultFaultEntryDiagElement(oFWPlatform)
            End If
        End Function
        Public Shared Function createFaultEntryDiagElement(ByVal oFWPlatform As enFirmwarePlatform, ByVal oDiagVersion As Version, ByVal btar() As Byte, ByVal intFaultEntryNumber As Integer, ByVal intFaultEntryLength As Integer, ByVal oControlboxFaultEntryData As clsFaultEntryAbstract) As IFaultElement
            Return createFaultEntryDiagElement(oFWPlatform, "", oDiagVersion, btar, intFaultEntryNumber, intFaultEntryLength, oControlboxFaultEntryData)
        End Function
        ''' <summary>
        ''' Decodes the fault number from the start of the bytes. BasicSFamily reads two bytes when
        ''' the diag major version is above 0, otherwise one. LogicDriveFamily reads one. Other
        ''' platforms and empty or Nothing arrays keep -1.
        ''' </summary>
        Public Shared Function createFaultEntryDiagElement(ByVal oFWPlatform As enFirmwarePlatform, ByVal sDeviceIdentifier As String, ByVal oDiagVersion As Version, ByVal btar() As Byte, ByVal intFaultEntryNumber As Integer, ByVal intFaultEntryLength As Integer, ByVal oControlboxFaultEntryData As clsFaultEntryAbstract) As IFaultElement
            Dim intFaultEntryFaultNumber As Integer = -1
            If (Not btar Is Nothing) AndAlso btar.Length > 0 Then
                Select Case oFWPlatform
                    Case enFirmwarePlatform.BasicSFamily
                        If oDiagVersion.Major > 0 Then
                            intFaultEntryFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 2, False)
                        Else
                            intFaultEntryFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 1, False)
                        End If
                    Case enFirmwarePlatform.LogicDriveFamily
                        intFaultEntryFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 1, False)
                End Select
            End If
            Dim oFEDiagElement As New clsControlboxFaultEntryDiagElement(oFWPlatform, sDeviceIdentifier, oDiagVersion, intFaultEntryNumber, intFaultEntryFaultNumber, intFaultEntryLength, btar, oControlboxFaultEntryData)
            ' RawData is assigned through IDataElement only after construction, once the element's
            ' own settings are in place.
            DirectCast(oFEDiagElement, IDataElement).RawData = btar
            Return oFEDiagElement
        End Function
    End Class
    ''' <summary>
    ''' Fault-log entry element. It maps the numeric fault number to an enum that depends on
    ''' platform and diag version, and builds a descriptive Name from it.
    ''' </summary>
    Public Class clsControlboxFaultEntryDataElement
        Inherits clsControlboxDataElement
        Implements IFaultElement
        Public Sub New(ByVal oFWPlatform As enFirmwarePlatform, ByVal intFaultEntryNum As Integer, ByVal intFaultEntryFaultNumber As Integer, ByVal oDiagVersion As Version, ByVal intEntryLength As Integer, ByVal isReadOnly As Boolean, ByVal dSingleValueReplacementDelegate As IDataElement.delegateValueReplace, ByVal strFormatPattern As String, Optional ByVal strComparePattern As String = "", Optional ByVal strCompareResultText As String = "", Optional ByVal bVisibleByCustomer As Boolean = True)
            Me._oFWPlatform = oFWPlatform
            Me._intFaultEntryNum = intFaultEntryNum
            Me._intFaultEntryFaultNumber = intFaultEntryFaultNumber
            Me.intLength = intEntryLength
            Me._oDiagVersion = oDiagVersion
            ' Chooses the enum type that matches platform and diag version. Numbers not defined
            ' there become that enum's NA. Platforms not listed use the diag enum's NA.
            Select Case Me.FWPlatform
                Case enFirmwarePlatform.BasicSFamily
                    If Me._oDiagVersion.Major > 0 Then
                        If isFaultDefined() Then
                            Me._oFaultEntryFaultNumber = CType(intFaultEntryFaultNumber, enFaultEntryFaultNumberDiag)
                        Else
                            Me._oFaultEntryFaultNumber = enFaultEntryFaultNumberDiag.NA
                        End If
                    Else
                        If isFaultDefined() Then
                            Me._oFaultEntryFaultNumber = CType(intFaultEntryFaultNumber, enFaultEntryFaultNumber)
                        Else
                            Me._oFaultEntryFaultNumber = enFaultEntryFaultNumber.NA
                        End If
                    End If
                Case enFirmwarePlatform.LogicDriveFamily
                    If isFaultDefined() Then
                        Me._oFaultEntryFaultNumber = CType(intFaultEntryFaultNumber, enFaultEntryFaultNumberDiagLOGICDrive)
                    Else
                        Me._oFaultEntryFaultNumber = enFaultEntryFaultNumberDiagLOGICDrive.NA
                    End If
                Case Else
                    Me._oFaultEntryFaultNumber = enFaultEntryFaultNumberDiag.NA
            End Select
            Me.bReadOnly = isReadOnly
            Me.dValueReplaceDelegate = dSingleValueReplacementDelegate
            Dim strTempFormatPattern As String = strFormatPattern
            ' Every "," becomes the culture's decimal separator and every ";" its list separator,
            ' literal text included. Example: with "." as decimal separator, "1,5" becomes "1.5".
            ' Compare pattern and result text get the same treatment so they can still match.
            strTempFormatPattern = strTempFormatPattern.Replace(",", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            strTempFormatPattern = strTempFormatPattern.Replace(";", Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            Me.strPattern = strTempFormatPattern
            Dim strTempComparePattern As String = strComparePattern
            strTempComparePattern = strTempComparePattern.Replace(",", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            strTempComparePattern = strTempComparePattern.Replace(";", Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            Me._strComparePattern = strTempComparePattern
            Dim strTempCompareResultText As String = strCompareResultText
            strTempCompareResultText = strTempCompareResultText.Replace(",", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            strTempCompareResultText = strTempCompareResultText.Replace(";", Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            Me._strCompareResultText = strTempCompareResultText
            Me._bVisibleByCustomer = bVisibleByCustomer
        End Sub
        Private _intFaultEntryNum As Integer
        Public ReadOnly Property FaultEntryNum As Integer Implements IFaultElement.FaultEntryNum
            Get
                Return _intFaultEntryNum
            End Get
        End Property
        Private _intFaultEntryFaultNumber As Integer
        ''' <summary>
        ''' The default Unknown never survives construction, since the constructor always assigns a
        ''' value.
        ''' </summary>
        Private _oFaultEntryFaultNumber As System.Enum = enFaultEntryFaultNumber.Unknown
        Public ReadOnly Property FaultEntryFaultNumber As [Enum]
            Get
                Return _oFaultEntryFaultNumber
            End Get
        End Property
        ''' <summary>
        ''' Returns the enum value converted to Integer when the number is defined in the enum
        ''' chosen by isFaultDefined, otherwise -1.
        ''' </summary>
        Public ReadOnly Property FaultEntryFaultNum As Integer Implements IFaultElement.FaultEntryFaultNum
            Get
                If Me._oDiagVersion.Major > 0 Then
                    If isFaultDefined() Then
                        Return Me._oFaultEntryFaultNumber
                    Else
                        Return -1
                    End If
                Else
                    If isFaultDefined() Then
                        Return Me._oFaultEntryFaultNumber
                    Else
                        Return -1
                    End If
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property Name As String
            Get
                Dim strFaultNumberDescription As String = ""
                strFaultNumberDescription = "Fault Nr.: " & Me._intFaultEntryNum
                If isFaultDefined() Then
                    If Me._intFaultEntryFaultNumber >= 0 Then
                        strFaultNumberDescription &= vbCr & vbCr & Me._oFaultEntryFaultNumber.ToString & " (Fault No.: " & Hex(Me._intFaultEntryFaultNumber).ToString & "h)"
                    Else
                        strFaultNumberDescription &= vbCr & vbCr & Me._oFaultEntryFaultNumber.ToString & " (No.: " & Me._intFaultEntryFaultNumber.ToString & ")"
                    End If
                Else
                    If Me._intFaultEntryFaultNumber >= 0 Then
                        strFaultNumberDescription &= vbCr & vbCr & enFaultEntryFaultNumber.NA.ToString & " (Fault No.: " & Hex(Me._intFaultEntryFaultNumber).ToString & "h)"
                    Else
                        strFaultNumberDescription &= vbCr & vbCr & enFaultEntryFaultNumber.NA.ToString & " (Fault No.: " & Me._intFaultEntryFaultNumber.ToString & ")"
                    End If
                End If
                Return strFaultNumberDescription
            End Get
        End Property
        Private _oFWPlatform As enFirmwarePlatform = enFirmwarePlatform.Unknown
        Public ReadOnly Property FWPlatform As enFirmwarePlatform Implements IFaultElement.FWPlatform
            Get
                Return _oFWPlatform
            End Get
        End Property
        Private _oDiagVersion As New Version(0, 0, 0)
        Public Property DiagVersion As Version Implements IFaultElement.DiagVersion
            Get
                Return _oDiagVersion
            End Get
            Set(value As Version)
                _oDiagVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Gives the same platform and version choice as the constructor and isFaultDefined, as a
        ''' Type.
        ''' </summary>
        Private ReadOnly Property EnumType As Type
            Get
                Select Case Me.FWPlatform
                    Case enFirmwarePlatform.BasicSFamily
                        If Me._oDiagVersion.Major > 0 Then
                            Return GetType(enFaultEntryFaultNumberDiag)
                        Else
                            Return GetType(enFaultEntryFaultNumber)
                        End If
                    Case enFirmwarePlatform.LogicDriveFamily
                        Return GetType(enFaultEntryFaultNumberDiagLOGICDrive)
                    Case Else
                        Return GetType(enFaultEntryFaultNumberDiag)
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Checks the stored number with Enum.IsDefined against the enum for the current platform
        ''' and diag version. A DiagVersion changed after construction changes the result, but not
        ''' the stored enum value.
        ''' </summary>
        Private Function isFaultDefined() As Boolean
            Select Case Me.FWPlatform
                Case enFirmwarePlatform.BasicSFamily
                    If Me._oDiagVersion.Major > 0 Then
                        Return [Enum].IsDefined(GetType(enFaultEntryFaultNumberDiag), Me._intFaultEntryFaultNumber)
                    Else
                        Return [Enum].IsDefined(GetType(enFaultEntryFaultNumber), Me._intFaultEntryFaultNumber)
                    End If
                Case enFirmwarePlatform.LogicDriveFamily
                    Return [Enum].IsDefined(GetType(enFaultEntryFaultNumberDiagLOGICDrive), Me._intFaultEntryFaultNumber)
                Case Else
                    Return [Enum].IsDefined(GetType(enFaultEntryFaultNumberDiag), Me._intFaultEntryFaultNumber)
            End Select
        End Function
        ''' <summary>
        ''' Shallow copy, the same as the base class.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Return Me.MemberwiseClone()
        End Function
    End Class
End Namespace
