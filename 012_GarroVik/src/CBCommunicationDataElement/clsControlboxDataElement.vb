' Holds one block of raw device bytes and turns it into display text by filling a text pattern
' with byte values, byte-range numbers, calculator formulas and repeat blocks. Assigning RawData
' is the trigger. The setter calls the instance parseData, which passes the element's pattern,
' compare texts, sign and hex flags and both replacement delegates into the recursive parseData
' function. That function rebuilds sNonParsedValues and returns the text cached in
' sFormattedValues. FormattedValue then chooses between this cached text, a hex dump of the bytes
' and the plain decimal bytes.
Option Strict On
Option Explicit On

#Region "Imports"

Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities

#End Region

Namespace CBCommunicationDataElement

    Public MustInherit Class clsControlboxDataElement
        Implements ICloneable, IDataElement

#Region " Member Attributes"
        Friend oSortingField As Object

        ''' <summary>
        ''' When True, FormattedValue returns the hex dump instead of the pattern result; parseData
        ''' also sets it on this element when the full replacement delegate throws.
        ''' </summary>
        Friend bPrintRawData As Boolean = False

        ''' <summary>
        ''' Applies hex conversion to every token value, without the 0x prefix that an H token adds.
        ''' </summary>
        Friend bHexOutput As Boolean
        ''' <summary>
        ''' Only readable through IsReadOnly, so it is changed by assigning the field directly, as
        ''' the fault entry constructor does.
        ''' </summary>
        Friend bReadOnly As Boolean = True

        ''' <summary>
        ''' When set, it receives the whole byte array and its return value replaces the pattern
        ''' result entirely.
        ''' </summary>
        Friend dFullReplaceDelegate As Func(Of Byte(), String)
        ''' <summary>
        ''' When set, it maps each numeric value to text in place of its decimal form, both for
        ''' single-byte {n} tokens and for byte-range tokens.
        ''' </summary>
        Friend dValueReplaceDelegate As Func(Of Long, String)

        Friend btarRawData As Byte()
        ''' <summary>
        ''' Space-separated decimal bytes, e.g. bytes {1, 255} give "1 255"; rebuilt on every parse.
        ''' </summary>
        Friend sNonParsedValues As String = ""
        ''' <summary>
        ''' Cache of the last parse result, empty until RawData is first assigned.
        ''' </summary>
        Friend sFormattedValues As String = ""

        ''' <summary>
        ''' Format pattern with the {n}, {a+b}, H, R, ?, [[...]] and [!] markers that parseData
        ''' interprets.
        ''' </summary>
        Friend sPattern As String
        ''' <summary>
        ''' parseData ignores this value; FormattedValue only uses it to decide on the #NonParsed
        ''' prefix.
        ''' </summary>
        Friend iLength As Integer
        Friend bSignedDataValue As Boolean = False
        ''' <summary>
        ''' If the finished text equals this, it is replaced by _sCompareResultText; with
        ''' _bComparePatternForInnerRepeat set, the test runs per repeat chunk instead, with ***
        ''' standing for the 1-based chunk position.
        ''' </summary>
        Friend _sComparePattern As String = ""
        Friend _sCompareResultText As String = ""
        Friend _bVisibleByCustomer As Boolean = False
        Friend _bComparePatternForInnerRepeat As Boolean = False

        ''' <summary>
        ''' Put before every byte in RawDataString, the first one included.
        ''' </summary>
        Friend sRawDataDelimiter As String = " "
        Friend sRawDataPrefix As String = ""
#End Region

#Region " Properties "

        ''' <summary>
        ''' Fetched from clsFormulaEngine.getInstance on every access and used to evaluate formula
        ''' strings to text.
        ''' </summary>
        Friend ReadOnly Property CalcEngine As clsFormulaEngine
            Get
                Return clsFormulaEngine.getInstance()
            End Get
        End Property

        Public Overridable ReadOnly Property FormatPattern As String Implements IDataElement.FormatPattern
            Get
                Return sPattern
            End Get
        End Property

        Public Overridable ReadOnly Property IsVisibleByCustomer As Boolean Implements IDataElement.IsVisibleByCustomer
            Get
                Return _bVisibleByCustomer
            End Get
        End Property

        ''' <summary>
        ''' Gets, if the data element should be read only or not (default is true)
        ''' </summary>
        ''' <value>Read only status (Default: True)</value>
        ''' <remarks>Set attribute only in the constructor</remarks>
        Public Overridable ReadOnly Property IsReadOnly() As Boolean Implements IDataElement.IsReadOnly
            Get
                Return bReadOnly
            End Get
        End Property

        Public Overridable ReadOnly Property FullReplaceDelegate As Func(Of Byte(), String) Implements IDataElement.FullReplaceDelegate
            Get
                Return dFullReplaceDelegate
            End Get
        End Property

        Public Overridable ReadOnly Property ValueReplaceDelegate As Func(Of Long, String) Implements IDataElement.ValueReplaceDelegate
            Get
                Return dValueReplaceDelegate
            End Get
        End Property

        ''' <summary>
        ''' Gets raw data from the data element instance.  Setting the raw data will cause the
        ''' element to parse the value and update the formatted value.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Property RawData As Byte() Implements IDataElement.RawData
            Get
                Return btarRawData
            End Get
            Set(value As Byte())

                ' Setting raw data re-runs the whole parse, while FormattedValue only reads the
                ' cache, so changes to HexOutput, Signed or the pattern show up only after RawData
                ' is assigned again.
                btarRawData = value
                ''update the parsed value
                parseData(btarRawData)

            End Set
        End Property

        ''' <summary>
        ''' Indicates if the value should be displayed as a hex value or not.
        ''' </summary>
        ''' <returns>A boolean, True indicated value will be displayed in hex</returns>
        ''' <remarks></remarks>
        Public Overridable Property HexOutput() As Boolean Implements IDataElement.HexOutput
            Get
                Return bHexOutput
            End Get
            Set(value As Boolean)
                bHexOutput = value
            End Set
        End Property

        ''' <summary>
        ''' The length of the raw data in bytes
        ''' </summary>
        ''' <value>Length is an integer</value>
        ''' <remarks>Setting the length does not change the size of the raw data, only tells the element what the 'proper' length of the raw data should be.</remarks>
        Public Overridable Property Length() As Integer Implements IDataElement.Length
            Get
                Return iLength
            End Get
            Set(value As Integer)
                iLength = value
            End Set
        End Property

        ''' <summary>
        ''' Property to indicate that the raw data is a signed number
        ''' </summary>
        ''' <value>Boolean</value>
        ''' <remarks></remarks>
        Public Overridable Property Signed() As Boolean Implements IDataElement.Signed
            Get
                Return bSignedDataValue
            End Get
            Set(value As Boolean)
                bSignedDataValue = value
            End Set
        End Property

        ''' <summary>
        ''' Get/set the flag indicating that the raw data should be printed instead of
        ''' the formatted data.
        ''' </summary>
        ''' <value>True/False</value>
        ''' <remarks></remarks>
        Public Overridable Property PrintRawData() As Boolean Implements IDataElement.PrintRawData
            Get
                Return bPrintRawData
            End Get
            Set(value As Boolean)
                bPrintRawData = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the delimiter for the raw data
        ''' </summary>
        ''' <value>String</value>
        ''' <remarks>Each byte gets printed as hex and prefixed with the RawDataPrefix (Default: empty)
        ''' and delimited by the RawDataDelimiter (Default: a blank)</remarks>
        Public Overridable Property RawDataDelimiter As String Implements IDataElement.RawDataDelimiter
            Get
                Return sRawDataDelimiter
            End Get
            Set(value As String)
                sRawDataDelimiter = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the prefix for the raw data
        ''' </summary>
        ''' <value>String for the prefix</value>
        ''' <remarks>Each byte gets printed as hex and prefixed with the RawDataPrefix (Default: empty)
        ''' and delimited by the RawDataDelimiter (Default: a blank)</remarks>
        Public Overridable Property RawDataPrefix As String Implements IDataElement.RawDataPrefix
            Get
                Return sRawDataPrefix
            End Get
            Set(value As String)
                sRawDataPrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the string representation of the byte array in hex
        ''' </summary>
        ''' <value>String</value>
        ''' <remarks>Each byte gets printed as hex and prefixed with the RawDataPrefix (Default: empty)
        ''' and delimited by the RawDataDelimiter (Default: a blank)</remarks>
        Public Overridable ReadOnly Property RawDataString As String Implements IDataElement.RawDataString
            Get
                Dim sDataString As String = ""

                ' Nothing gives an empty string, not the prefix alone.
                If btarRawData Is Nothing Then
                    Return ""
                End If

                'Convert all bytes to hex but delimited by the RawDataDelimiter
                sDataString = sRawDataPrefix
                ' X2 gives two uppercase hex digits and the delimiter precedes each one, so prefix
                ' "" and delimiter " " over bytes {10, 255} give " 0A FF".
                For ibx = 0 To btarRawData.Length - 1
                    sDataString &= RawDataDelimiter & Format(btarRawData(ibx), "X2")
                Next 'ibx

                Return sDataString

            End Get
        End Property

        ''' <summary>
        ''' The name of the data element (i.e. what it represents)
        ''' </summary>
        ''' <value>String</value>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property Name As String Implements IDataElement.Name
            Get
                ' clsFaultEntryDataElement overrides this empty name.
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets the Sorting field value 
        ''' </summary>
        ''' <value>Object</value>
        ''' <remarks></remarks>
        Public Overridable Property SortingField() As Object Implements IDataElement.SortingField
            Get
                Return oSortingField
            End Get
            Set(value As Object)
                oSortingField = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the formatted value of the raw data based on the pattern
        ''' </summary>
        ''' <value>String - if the PrintRawData property is true, the return value is the string representation of the raw data, else the formatted value (based on the pattern</value>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property FormattedValue As String Implements IDataElement.FormattedValue
            Get

                ' Raw display wins over everything; otherwise the cached parse result is used when
                ' it is usable.
                If PrintRawData Then
                    Return RawDataString
                Else
                    ' The cached text counts only when a pattern or a full delegate exists; an
                    ' empty result falls back to the decimal bytes.
                    If sFormattedValues <> "" AndAlso (sPattern <> "" OrElse FullReplaceDelegate IsNot Nothing) Then
                        Return sFormattedValues
                    Else
                        ' Multi-byte elements get a prefix, e.g. Length 2 with bytes {1, 2} gives
                        ' "#NonParsed: 1 2"; Length 0 or 1 shows just the numbers.
                        Return CStr(IIf(Length > 1, "#NonParsed: ", "")) & sNonParsedValues
                    End If
                End If

            End Get
        End Property

        Public Overridable ReadOnly Property NonParsedValue As String Implements IDataElement.NonParsedValue
            Get
                Return sNonParsedValues
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Parses the passed byte array and stores it formatted based on the pattern
        ''' </summary>
        ''' <param name="btarData">Byte array to model</param>
        ''' <remarks></remarks>
        Protected Overridable Sub parseData(btarData As Byte())
            ' Hands the element's own settings to the worker; sNonParsedValues is ByRef, so it is
            ' refreshed as a side effect, and the return value becomes the cache that
            ' FormattedValue reads.
            sFormattedValues = parseData(btarData, sPattern, sNonParsedValues, _sComparePattern, _sCompareResultText, _bComparePatternForInnerRepeat, Me.Signed, Me.HexOutput, Me.FullReplaceDelegate, Me.ValueReplaceDelegate)
        End Sub

        Public Overridable Property IncludeDebugInfo As Boolean = False

        Public Property Tag As Object = Nothing Implements IDataElement.Tag
        ''' <summary>
        ''' Recursive worker that fills a copy of the pattern in two passes: single-byte {n} tokens
        ''' first, then byte-range tokens with optional formulas, hex and repeat. It writes the
        ''' decimal byte list to sNonParsedValues and returns the text, which may be the pattern
        ''' itself on delegate failure or "N/A (Flt)" on Nothing input.
        ''' </summary>
        Protected Function parseData(btarData As Byte(),
                                     sPattern As String,
                                     ByRef sNonParsedValues As String,
                                     sComparePattern As String,
                                     sCompareResultText As String,
                                     bComparePatternForInnerRepeat As Boolean,
                                     bSignedDataValue As Boolean,
                                     bHexOutput As Boolean,
                                     Optional dFullReplaceDelegate As Func(Of Byte(), String) = Nothing,
                                     Optional dValueReplaceDelegate As Func(Of Long, String) = Nothing) As String
            'Parses the data that should be tested against the pattern
            '---------------------------------------------------------
            'generates the value for the byte-arrays

            Dim sFormattedValues As String = ""
            ' Cleared up front so that Nothing input leaves it empty.
            sNonParsedValues = ""

            If btarData IsNot Nothing Then

                'Get the non parsed values from btarData
                Dim bFirst As Boolean = True
                For Each bytValue As Byte In btarData
                    sNonParsedValues &= CStr(IIf(bFirst, "", " ")) & bytValue.ToString
                    bFirst = False
                Next 'bytValue

                ' A full delegate short-circuits everything after it, including the compare test
                ' and the trailing CRLF trim; if it throws, the element switches itself to raw
                ' display and the pattern text is returned.
                If dFullReplaceDelegate IsNot Nothing Then
                    Try
                        Return dFullReplaceDelegate(btarData)
                    Catch ex As Exception
                        PrintRawData = True
                        Return sPattern
                    End Try
                End If

                ' An empty pattern with no delegate leaves the result empty, so FormattedValue
                ' falls back to the decimal bytes.
                If sPattern <> "" Then

                    sFormattedValues = sPattern

                    '++++++++++++++ 1. Numerical value replacement

                    For iByteIndex As Int32 = 0 To btarData.Length - 1
                        If dValueReplaceDelegate Is Nothing Then
                            ' Pass 1, e.g. pattern "T={0}" with bytes {25} becomes "T=25"; with a
                            ' value delegate, its text for 25 is used instead.
                            sFormattedValues = sFormattedValues.Replace("{" & iByteIndex.ToString & "}", btarData(iByteIndex).ToString)
                        Else
                            sFormattedValues = sFormattedValues.Replace("{" & iByteIndex.ToString & "}", dValueReplaceDelegate(CLng(btarData(iByteIndex))))
                        End If
                    Next

                    '++++++++++++++ 2. Formular calculation and text replacement

                    Dim iStartPos As Integer = -1
                    Dim iEndPos As Integer = -1
                    Dim iPlusPos As Integer = -1
                    Dim sLastOutput As String = ""
                    Dim sFormular As String = ""
                    Dim iFormularStartPos As Integer = -1
                    Dim iFormularEndPos As Integer = -1
                    Dim bHexOutputInThisPart As Boolean = False
                    ' iRepeatByteEnd caps how many chunks an R token produces.
                    Dim iRepeatByte As Integer = 0
                    Dim iRepeatByteEnd As Integer = 0
                    Dim sSubText As String = ""
                    Dim sSubFormattedText As String = ""
                    Dim bUseResultFormulars As Boolean = False
                    Dim bUseParsedFormular As Boolean = False
                    Dim bRawResult As Boolean = False
                    Try
                        ' A leading [!] is dropped now; after all tokens are done, the whole text
                        ' is evaluated by the formula engine.
                        If sFormattedValues.StartsWith("[!]") Then
                            bRawResult = True
                            sFormattedValues = sFormattedValues.Remove(0, 3)
                        End If

                        ' Pass 2 handles one byte-range token per outer iteration, always the one
                        ' between the first { and the first } in the text.
                        Do While (sFormattedValues.Contains("{") And sFormattedValues.Contains("}") And sFormattedValues.Contains("+")) Or sLastOutput = sFormattedValues
                            sLastOutput = sFormattedValues
                            iStartPos = sFormattedValues.IndexOf("{")
                            iEndPos = sFormattedValues.IndexOf("}")
                            If iStartPos >= 0 AndAlso iEndPos > 0 Then
                                iPlusPos = sFormattedValues.IndexOf("+", Math.Max(iStartPos, 0))
                            Else
                                iPlusPos = -1
                            End If

                            Dim iFromByte As Integer = 0
                            Dim iToByte As Integer = 0
                            Dim sFromByte As String = "0"
                            Dim sToByte As String = "0"

                            ' R in the token marks a repeat block, and the number after R up to }
                            ' is the chunk count, e.g. {0+1R3} reads up to three 2-byte chunks.
                            If sFormattedValues.Substring(iStartPos, iEndPos - iStartPos + 1).IndexOf("R") >= 0 Then
                                bUseResultFormulars = True
                                iRepeatByte = iStartPos + sFormattedValues.Substring(iStartPos, iEndPos - iStartPos + 1).IndexOf("R")
                                iRepeatByteEnd = CInt(sFormattedValues.Substring(iRepeatByte + 1, iEndPos - iRepeatByte - 1))
                            End If
                            ' H anywhere in the token requests 0x-prefixed hex; the start index
                            ' then skips one character, so H is expected right after {, as in
                            ' {H0+1}.
                            bHexOutputInThisPart = sFormattedValues.Substring(iStartPos, iEndPos - iStartPos + 1).IndexOf("H") >= 0

                            If Not bHexOutputInThisPart Then
                                sFromByte = sFormattedValues.Substring(iStartPos + 1, iPlusPos - iStartPos - 1)
                            Else
                                sFromByte = sFormattedValues.Substring(iStartPos + 1 + 1, iPlusPos - iStartPos - 1 - 1)
                            End If

                            If Not bUseResultFormulars Then
                                sToByte = sFormattedValues.Substring(iPlusPos + 1, iEndPos - iPlusPos - 1)
                            Else
                                ' For a repeat token, b is read up to R instead of up to }.
                                sToByte = sFormattedValues.Substring(iPlusPos + 1, iRepeatByte - iPlusPos - 1)
                            End If

                            ' A ? in either position leaves iFromByte and iToByte at 0 and makes
                            ' the [[...]] text act as its own pattern, parsed recursively.
                            If sFromByte <> "?" AndAlso sToByte <> "?" Then
                                iFromByte = CInt(sFromByte)
                                iToByte = CInt(sToByte)
                                bUseParsedFormular = False
                            Else
                                bUseParsedFormular = True
                            End If

                            Dim iBytePosition As Integer = 0
                            Dim btarSubData(-1) As Byte
                            ' Runs once for an ordinary token and once per chunk for a repeat
                            ' token.
                            Do
                                Dim iSubNumericalValue As Long = 0
                                Dim sSubValueText As String = ""

                                iBytePosition += 1
                                ' b counts extra bytes, so {a+b} reads b+1 bytes from index a,
                                ' e.g. {2+1} reads bytes 2 and 3 as one number; more than 4 bytes
                                ' or a range outside the array yields -1.
                                If iToByte + 1 <= 4 And clsConvert.checkByteLimits(btarData, iFromByte, iToByte + 1) Then
                                    Try
                                        If bSignedDataValue Then
                                            iSubNumericalValue = CLng(clsConvert.convertByteArray2Int(btarData, iFromByte, iToByte + 1, False))
                                        Else
                                            iSubNumericalValue = CLng(clsConvert.convertByteArray2UInt(btarData, iFromByte, iToByte + 1, False))
                                        End If

                                    Catch ex As Exception
                                        iSubNumericalValue = -1

                                    End Try
                                Else
                                    iSubNumericalValue = -1
                                End If

                                If bUseResultFormulars Then
                                    ' The current chunk is copied out so that tokens inside the
                                    ' formula index from 0 within the chunk.
                                    ReDim btarSubData(iToByte)
                                    Array.Copy(btarData, iFromByte, btarSubData, 0, iToByte + 1)
                                End If

                                sSubValueText = iSubNumericalValue.ToString

                                iFormularStartPos = sFormattedValues.IndexOf("[[")
                                iFormularEndPos = sFormattedValues.IndexOf("]]")
                                ' A formula counts only when [[ starts right after the token's }.
                                ' It is removed from the working text, and for a repeat token the
                                ' text with the formula still in place is kept in sSubText so that
                                ' the next chunk finds it again.
                                If iEndPos + 1 = iFormularStartPos Then
                                    'Replace{0 + 0}& [[...]] in the pattern with the computed value
                                    If bUseResultFormulars Then
                                        sSubText = sFormattedValues
                                    End If
                                    sFormular = sFormattedValues.Substring(iFormularStartPos + 2, iFormularEndPos - iFormularStartPos - 2)
                                    sFormattedValues = sFormattedValues.Remove(iFormularStartPos, iFormularEndPos - iFormularStartPos + 2)
                                    ' ?? is the placeholder for the value, e.g. value 250 with
                                    ' [[??/10]] sends "250/10" to the engine.
                                    If sFormular.IndexOf("??") > -1 Then
                                        If bUseResultFormulars Then
                                            Dim sLastSubFormular As String = ""

                                            Dim iSubFormularStartPos As Integer = -1
                                            Dim iSubFormularPlusPos As Integer = -1
                                            Dim iSubFormularEndPos As Integer = -1
                                            Dim iSubFromByte As Integer = -1
                                            ' Inside a repeat formula, each {c+d} reads from the
                                            ' current chunk and is replaced by its value, quoted
                                            ' if a value delegate exists and 0x hex if the outer
                                            ' token had H.
                                            Do While (sFormular.Contains("{") AndAlso sFormular.Contains("+") AndAlso sFormular.Contains("}")) Or sLastSubFormular = sFormular
                                                sLastSubFormular = sFormular
                                                iSubFormularStartPos = sFormular.IndexOf("{")
                                                iSubFormularPlusPos = sFormular.IndexOf("+", iSubFormularStartPos)
                                                iSubFormularEndPos = sFormular.IndexOf("}", iSubFormularPlusPos)

                                                Dim iSubValueFromByte As Integer = 0
                                                Dim iSubValueToByte As Integer = 0

                                                iSubFromByte = CInt(sFormular.Substring(iSubFormularStartPos + 1, iSubFormularPlusPos - iSubFormularStartPos))
                                                Dim iSubToByte As Integer = CInt(sFormular.Substring(iSubFormularPlusPos + 1, iSubFormularEndPos - iSubFormularPlusPos - 1))

                                                iSubValueFromByte = iSubFromByte
                                                iSubValueToByte = iSubToByte

                                                If clsConvert.checkByteLimits(btarSubData, iSubValueFromByte, iSubValueToByte + 1) Then
                                                    Try
                                                        If bSignedDataValue Then
                                                            iSubNumericalValue = clsConvert.convertByteArray2Int(btarSubData, iSubValueFromByte, iSubValueToByte + 1, False)
                                                        Else
                                                            iSubNumericalValue = clsConvert.convertByteArray2UInt(btarSubData, iSubValueFromByte, iSubValueToByte + 1, False)
                                                        End If

                                                    Catch ex As Exception
                                                        iSubNumericalValue = -1
                                                    End Try
                                                Else
                                                    iSubNumericalValue = -1
                                                End If
                                                If dValueReplaceDelegate Is Nothing Then
                                                    sSubValueText = iSubNumericalValue.ToString
                                                Else
                                                    sSubValueText = """" & dValueReplaceDelegate(iSubNumericalValue) & """"
                                                End If
                                                If bHexOutputInThisPart Then
                                                    Dim sOriginalStr As String = sSubValueText
                                                    Try
                                                        sSubValueText = "0x" & Hex(sSubValueText).PadLeft(2, CChar("0"))
                                                    Catch ex As Exception
                                                        sSubValueText = sOriginalStr
                                                    End Try
                                                End If

                                                iSubFormularStartPos = iSubFormularStartPos - 2
                                                sFormular = sFormular.Replace(sFormular.Substring(iSubFormularStartPos, iSubFormularEndPos - iSubFormularStartPos + 1), sSubValueText)

                                            Loop
                                        End If
                                        ' Fills ?? with sSubValueText, which holds the value of
                                        ' the last inner token replaced, or the chunk value if
                                        ' there was none.
                                        sFormular = sFormular.Replace("??", sSubValueText)

                                        sSubValueText = CalcEngine.calcFormulaEngine(sFormular)
                                    Else
                                        If bUseParsedFormular Then
                                            ' With a ? token, the formula is parsed as a pattern
                                            ' over the whole array and its result is then
                                            ' evaluated.
                                            sSubValueText = parseData(btarData, sFormular, sNonParsedValues, sComparePattern, sCompareResultText, bComparePatternForInnerRepeat, bSignedDataValue, bHexOutput, dFullReplaceDelegate, dValueReplaceDelegate)
                                            sSubValueText = CalcEngine.calcFormulaEngine(sSubValueText)
                                        Else
                                            ' Otherwise the value is put in front of the formula,
                                            ' e.g. value 250 with [[/10]] is evaluated as "250/10"
                                            ' and shown as a single with 3 decimals, right-aligned
                                            ' in 8 characters ("  25.000" where the decimal
                                            ' separator is a point).
                                            sSubValueText = String.Format("{0,8:N3}", CSng(CalcEngine.calcFormulaEngine(iSubNumericalValue & sFormular)))
                                        End If
                                    End If
                                Else
                                    '+++++++++ No formular, just replace the value instead
                                    If dValueReplaceDelegate Is Nothing Then
                                        ' A read that failed or was out of range shows as -1, or
                                        ' as the delegate's text for -1.
                                        sSubValueText = iSubNumericalValue.ToString
                                    Else
                                        sSubValueText = dValueReplaceDelegate(iSubNumericalValue)
                                    End If
                                End If

                                ' Hex applies to whatever text results, e.g. 255 gives FF, or 0xFF
                                ' for an H token, and 10 pads to 0A; text that Hex cannot convert
                                ' is kept unchanged.
                                If bHexOutput Or bHexOutputInThisPart Then
                                    Dim sOriginalStr As String = sSubValueText
                                    Try
                                        sSubValueText = CStr(IIf(bHexOutputInThisPart, "0x", "")) & Hex(sSubValueText).PadLeft(2, CChar("0"))
                                    Catch ex As Exception
                                        sSubValueText = sOriginalStr
                                    End Try
                                End If

                                If bUseResultFormulars Then
                                    ' Advances to the next chunk by the chunk width b+1.
                                    iFromByte = iFromByte + (iToByte + 1)

                                    ' #VALUE! from the engine, in any case, ends the repeat
                                    ' without appending that chunk.
                                    If sSubValueText.ToUpper <> "#VALUE!" Then
                                        sSubValueText = sSubValueText.Replace("***", iBytePosition.ToString)
                                        If bComparePatternForInnerRepeat AndAlso
                                            sSubValueText = sComparePattern.Replace("***", iBytePosition.ToString) Then
                                            sSubValueText = sCompareResultText.Replace("***", iBytePosition.ToString)
                                        End If
                                        sSubFormattedText &= sSubValueText
                                    Else
                                        bUseResultFormulars = False
                                    End If
                                    ' Stops after iRepeatByteEnd chunks, on #VALUE!, or when the
                                    ' next chunk would not fit, e.g. 6 bytes with {0+1R5}: chunks
                                    ' start at 0, 2 and 4, then 6 + 2 > 6 ends the repeat and the
                                    ' joined chunk texts replace the token.
                                    If (Not bUseResultFormulars) Or ((iFromByte + iToByte + 1 > btarData.Length) Or (iBytePosition >= iRepeatByteEnd)) Then
                                        bUseResultFormulars = False
                                        ' Replace swaps every identical copy of the token text at
                                        ' once.
                                        sFormattedValues = sFormattedValues.Replace(sFormattedValues.Substring(iStartPos, iEndPos - iStartPos + 1), sSubFormattedText)
                                        sSubFormattedText = ""
                                    Else
                                        ' Restores the text with the formula for the next chunk.
                                        sFormattedValues = sSubText
                                    End If

                                Else
                                    ' An ordinary token is replaced exactly at its position, so
                                    ' identical tokens later in the text are handled on later
                                    ' passes.
                                    sFormattedValues = sFormattedValues.Remove(iStartPos, iEndPos - iStartPos + 1)
                                    sFormattedValues = sFormattedValues.Insert(iStartPos, sSubValueText)
                                End If

                            Loop While bUseResultFormulars

                        Loop
                        If bRawResult Then
                            ' [!] mode: the formula brackets are stripped and the whole text
                            ' becomes one engine expression.
                            sFormattedValues = sFormattedValues.Replace("[[", "").Replace("]]", "")
                            sFormattedValues = CalcEngine.calcFormulaEngine(sFormattedValues)
                        End If

                    Catch ex As Exception
                        ' Any exception discards the unfinished iteration and keeps the text as it
                        ' stood at that iteration's start.
                        sFormattedValues = sLastOutput
                    End Try

                End If
            Else
                ' Nothing as input gives this fixed marker instead of an empty text.
                sFormattedValues = "N/A (Flt)"
            End If

            ' Whole-result compare, skipped when the compare is meant for repeat chunks, e.g. a
            ' result of "0" with compare pattern "0" turns into the compare result text.
            If sFormattedValues <> "" And Not bComparePatternForInnerRepeat And sFormattedValues = sComparePattern Then
                sFormattedValues = sCompareResultText
            End If

            ' One trailing CRLF is trimmed.
            If sFormattedValues.EndsWith(vbCrLf) Then
                sFormattedValues = sFormattedValues.Remove(sFormattedValues.Length - 2)
            End If

            Return sFormattedValues

        End Function

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy: the raw byte array, delegates, sorting field and
        ''' Tag are shared with the copy, while flags and string fields are copied.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

    End Class

End Namespace
