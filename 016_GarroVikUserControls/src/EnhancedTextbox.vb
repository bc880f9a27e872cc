' A Windows Forms text box that accepts only numbers that fit a chosen data type, keeps the value
' as decimal text, and can show it in decimal, binary, hexadecimal or octal. Every candidate text
' (a keystroke, a paste, a Text assignment, leaving the field) goes through isValid. It turns
' non-decimal text back into decimal, test-parses it as the input type, checks the digit count,
' and either stores it or rolls back, raises an error event and starts the error timer. OnLeave
' then checks min/max, applies optional rounding to a multiple, rewrites the display and raises
' the result events. Radix conversion goes through a 32-bit integer. Set _InputDataType before the
' limits, rounding and display type, because their setters clamp or reset against the current
' type.
Imports System.Threading.Thread
Imports System.ComponentModel

''' <summary>
''' Makes the Visual Studio designer open this class in the code editor rather than a design
''' surface.
''' </summary>
<DesignerCategoryAttribute("Code")> _
 Public Class EnhancedTextbox

    ''' <summary>
    ''' Smallest point size getFontSize will shrink to; it is also the size returned when no
    ''' measured size fits.
    ''' </summary>
    Private Const sMinFontSize As Double = 5.5

#Region "\\\\ Constructor and Destructor ///////////////////////////////////////////////////////"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs the parameterless constructor, which already calls InitializeComponent
        ' and inits.
        MyClass.New()
        Container.Add(Me)

        ' inits runs a second time here, after the component has been added to the container,
        ' reapplying every default.
        Call inits()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()

        InitializeComponent()

        Call inits()
    End Sub

    ''' <summary>
    ''' Sets defaults through the public properties so that their setter side effects apply. The
    ''' order matters: each later setter can overwrite what an earlier one chose.
    ''' </summary>
    Private Sub inits()
        Me._UseNumberFormatGroupSeparator = True
        ' With both limits at 0, _IsMinMaxDefined is False and checkLimits accepts any value that
        ' parses.
        Me._MaxValue = 0
        Me._MinValue = 0
        Me._AllowNegative = True
        Me._InputDataType = enInputDataType.DECIMAL
        Me._DisplayNumberType = enNumberType.DECIMAL
        ' An empty ContextMenu takes the place of the built-in edit menu on right-click, so
        ' keyboard pasting through ProcessCmdKey is the checked paste route.
        Me.ContextMenu = New ContextMenu
        Me._NumericPrecision = 0
        ' The _BinaryDigits setter maps every value up to 8, including -1, to BYTE. So after inits
        ' the input type is BYTE, not the DECIMAL assigned above. Set _InputDataType after
        ' construction to get another type.
        Me._BinaryDigits = -1
        Me.TextAlign = HorizontalAlignment.Right
        ' The base text is set directly first so the overriding setter below starts from a "0"
        ' display and runs its validation and storage against it.
        MyBase.Text = "0"
        Me.Text = "0" ' Set last to get the initials right.
        Me.AutoSize = False
        MyBase.AutoSize = False
        ' Takes the font as it is after InitializeComponent; getFontSize always measures from this
        ' font, so later shrinking never compounds.
        Me.fStandardFont = MyBase.Font
    End Sub

    ''' <summary>
    ''' One-shot error timer: startTimer sets its interval and starts it, and eventErrorTimer stops
    ''' it on the first tick.
    ''' </summary>
    Private WithEvents tmrError As System.Windows.Forms.Timer = New Windows.Forms.Timer

    ''' <summary>
    ''' Suppresses finalization before calling Dispose(True), so the disposing path runs only once
    ''' for an explicitly disposed box.
    ''' </summary>
    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Runs the non-disposing path when the box is collected without Dispose being called.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Me.Dispose(False)
    End Sub

    Private bDisposed As Boolean = False

#End Region

#Region "\\\\ Declarations of enums and defauls ///////////////////////////////////////////////"

    ''' <summary>
    ''' Raised from OnLeave with bOnLeave True when the value is outside min/max or its conversion
    ''' to decimal fails.
    ''' </summary>
    Public Event EventValueExeedsLimits(ByVal oTB As Object, ByVal bOnLeave As Boolean)
    ''' <summary>
    ''' Raised by isValid for every rejected candidate, including single rejected keystrokes and
    ''' pastes, with the reason code.
    ''' </summary>
    Public Event EventGeneralInputError(ByVal oTB As Object, ByVal oEnumInputError As enInputError)
    ''' <summary>
    ''' Raised by OnLeave after an accepted value and by the error timer tick once the error colour
    ''' is cleared.
    ''' </summary>
    Public Event EventInputOKClearError(ByVal oTB As Object)
    ''' <summary>
    ''' Raised at the end of every OnLeave run, including those triggered by Enter, Validating and
    ''' checkValidity.
    ''' </summary>
    Public Event EventOnLeave(ByVal oTB As Object)
    ''' <summary>
    ''' Raised from OnTextChanged only after the text has validated, so the third argument is always
    ''' False as raised here.
    ''' </summary>
    Public Event EventValidUserInput(ByVal oTB As Object, ByVal strChangedValue As String, ByVal bExceedDataDefinition As Boolean)

    ''' <summary>
    ''' The plain .NET numeric kinds. Each one has its own parse in isValid, a byte size in
    ''' getDataBytes and a range in calcMinLimit and calcMaxLimit.
    ''' </summary>
    Public Enum enInputDataType
        [DECIMAL]
        [SINGLE]
        [DOUBLE]
        [USHORT]
        [SHORT]
        [INTEGER]
        [UINTEGER]
        [LONG]
        [BYTE]
        ''' <summary>
        ''' Kinds of value the parameter sets and LOGIClink parameters of the core give the box. Each
        ''' is checked like the plain type it holds: FloatingPoint like DOUBLE; FixPoint (a scaled
        ''' value), Natural and enmStromInt (shown with decimals through a conversion) like DECIMAL;
        ''' enmArray, Hexadecimal and DezimalZahl (whole unsigned fields) like UINTEGER. Undefined,
        ''' ParameterPackage (a group entry) and eRegularExpression fall to the INTEGER check.
        ''' </summary>
        Undefined
        FloatingPoint
        FixPoint
        Natural
        enmStromInt
        enmArray
        Hexadecimal
        DezimalZahl
        eRegularExpression
        ParameterPackage
    End Enum

    ''' <summary>
    ''' Radix of the displayed text. DECIMAL is shown and stored directly; the other three go
    ''' through the 32-bit conversion routines at the end of the class.
    ''' </summary>
    Public Enum enNumberType
        [DECIMAL]
        BINARY
        HEXADECIMAL
        OCTAL
    End Enum

    ''' <summary>
    ''' Reason passed with EventGeneralInputError. isValid sets WRONGKEY for FormatException,
    ''' OVERFLOW for OverflowException, GENERAL for other exceptions, and MAXNUMBEROFDIGITS when the
    ''' length check fails.
    ''' </summary>
    Public Enum enInputError
        NOERROR
        GENERAL
        WRONGKEY
        OVERFLOW
        MAXNUMBEROFDIGITS
    End Enum

#End Region

#Region "\\\\ Private Vars ///////////////////////////////////////////////////////////////////"

    Private oInputDataType As enInputDataType
    Private oDisplayNumberType As enNumberType
    ''' <summary>
    ''' The value in decimal text, independent of the display radix. Read it through
    ''' StoredDecimalValue, whose getter may reformat it.
    ''' </summary>
    Private strStoredDecimalValue As String = "0"
    Private strDefaultInitDecimalValue As String = "0"
    ''' <summary>
    ''' Snapshot taken at the start of each isValid call and written back when the candidate is
    ''' rejected.
    ''' </summary>
    Private strStoredDecimalValueTemp As String
    Private dblMaxValue As Double
    Private dblMinValue As Double
    Private intPrecision As Integer
    Private bAllowNegative As Boolean
    Private bValid As Boolean = True
    ''' <summary>
    ''' Digit limit computed on each isValid call for non-floating types; -1 turns the length check
    ''' off.
    ''' </summary>
    Private intNumberOfDigits As Integer = -1
    Private intBinaryDigits As Integer = -1
    ''' <summary>
    ''' Group width for binary display; the default of 8 splits the bits into bytes.
    ''' </summary>
    Private intBinarySpaceCharDividerPosition As Integer = 8
    Private colBackError As Color = Color.OrangeRed
    Private colBackNoError As Color = Color.White
    Private colBackNegativ As Color = Color.LightBlue
    Private bValueIncorrect As Boolean = False
    Private intTimeKeyError As Integer = 250
    Private oInputError As enInputError = enInputError.NOERROR
    Private bUseNumberFormatGroupSeparator As Boolean = True
    ''' <summary>
    ''' Set by isValid from the latest candidate. It selects the negative back colour and lets
    ''' getMaxNumberOfDigits allow one more character for the sign.
    ''' </summary>
    Private bValueIsNegative As Boolean = False
    Private fStandardFont As Font = MyBase.Font
    ''' <summary>
    ''' Step for rounding to a multiple. Rounding happens in calcRoundInteger only when this is at
    ''' least 2 and bRoundIntegerFunction is True.
    ''' </summary>
    Private iRoundInteger As Integer = -1
    Private bRoundIntegerFunction As Boolean = False

#End Region

#Region "\\\\ Properties ////////////////////////////////////////////////////////////////////////////"

    <Description("Sets the numeric input type")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _InputDataType() As enInputDataType
        Set(ByVal Value As enInputDataType)
            Me.oInputDataType = Value
            ' BYTE, DOUBLE and DECIMAL switch rounding off and reset the step to 0; any other type
            ' keeps the current rounding settings. Set _RoundValue after the type.
            If Value = enInputDataType.BYTE Or Value = enInputDataType.DOUBLE Or Value = enInputDataType.DECIMAL Then
                Me.bRoundIntegerFunction = False
                Me.iRoundInteger = 0
            End If
        End Set
        Get
            Return Me.oInputDataType
        End Get
    End Property

    <Description("Sets the display type of the value (Note: InputDataType must be set first")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _DisplayNumberType() As enNumberType
        Get
            Return Me.oDisplayNumberType
        End Get
        Set(ByVal Value As enNumberType)
            ' Save the current Text Value
            Dim strCurrentValue As String = Me._StoredDecimalValue

            ' A non-decimal display is kept only for integer-like input types. For any other type
            ' the input type is forced to BYTE. The saved decimal value is then written back
            ' through Text so it is redrawn in the new radix. If the value does not fit the new
            ' type, the Text setter keeps the previous stored value.
            Me.oDisplayNumberType = Value
            Select Case Value
                Case enNumberType.BINARY, enNumberType.HEXADECIMAL, enNumberType.OCTAL
                    Select Case Me._InputDataType
                        Case enInputDataType.BYTE, enInputDataType.UINTEGER, enInputDataType.INTEGER, enInputDataType.SHORT, enInputDataType.USHORT, enInputDataType.LONG, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                            Me.oDisplayNumberType = Value
                        Case Else
                            Me._InputDataType = enInputDataType.BYTE
                    End Select
                Case Else
                    Me.oDisplayNumberType = Value
            End Select
            ' Restore the current Text Value
            Me.Text = strCurrentValue
        End Set
    End Property

    Public Property ShowLeadingZeroesForHex() As Boolean
        Get
            Return _ShowLeadingZeroesForHex
        End Get
        Set(ByVal value As Boolean)
            _ShowLeadingZeroesForHex = value
        End Set
    End Property

    Private _ShowLeadingZeroesForHex As Boolean

    ''' <summary>
    ''' Limits count as defined when either one is non-zero. For example, Min 0 and Max 100 gives
    ''' True; Min 0 and Max 0 gives False.
    ''' </summary>
    Public ReadOnly Property _IsMinMaxDefined() As Boolean
        Get
            Return Not (Me._MaxValue = 0 And Me._MinValue = 0)
        End Get
    End Property

    <Description("Sets the maximum value. It must be higher than MinValue and less than the maximum allowed value of InputType. When both, MinValue and MaxValue are set to 0, then they are ignored.")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _MaxValue() As Double
        Get
            Return Me.dblMaxValue
        End Get
        Set(ByVal Value As Double)
            ' calcMaxLimit checks the value against the current input type's range and replaces an
            ' out-of-range value with the type maximum. For BYTE, both 300 and -5 become 255.
            Me.dblMaxValue = Me.calcMaxLimit(Value)
        End Set
    End Property

    <Description("Sets the minimum value. It must be less than MaxValue and higher than the minimum allowed value of InputType. When both, MinValue and MaxValue are set to 0, then they are ignored.")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _MinValue() As Double
        Get
            Return Me.dblMinValue
        End Get
        Set(ByVal Value As Double)
            ' calcMinLimit replaces an out-of-range value with the type minimum. For BYTE, 300
            ' becomes 0; for SHORT, -40000 becomes -32768.
            Me.dblMinValue = Me.calcMinLimit(Value)
        End Set
    End Property

    <Description("Format value with group separator display")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _UseNumberFormatGroupSeparator() As Boolean
        Get
            Return Me.bUseNumberFormatGroupSeparator
        End Get
        Set(ByVal Value As Boolean)
            Me.bUseNumberFormatGroupSeparator = Value
        End Set
    End Property

    <Description("Allows negative values. Not supported for InputType: Byte")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _AllowNegative() As Boolean
        Get
            Return Me.bAllowNegative
        End Get
        Set(ByVal Value As Boolean)
            Me.bAllowNegative = Value
        End Set
    End Property

    Private Property StoredDecimalValue() As String
        Get
            ' With grouping on, the getter returns the value run through FormatNumber at
            ' _NumericPrecision decimals, with regional settings for grouping. For example,
            ' "1234.5" at precision 2 gives "1,234.50" under en-US. Text that cannot be formatted
            ' comes back as a formatted zero, so the getter can differ from what the setter
            ' stored.
            If _UseNumberFormatGroupSeparator Then
                Try
                    Return FormatNumber(strStoredDecimalValue, _NumericPrecision, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Catch ex As Exception
                    Return FormatNumber("0", _NumericPrecision, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End Try
            Else
                Return strStoredDecimalValue
            End If
        End Get
        Set(ByVal Value As String)
            Me.strStoredDecimalValue = Value
        End Set
    End Property

    <Description("Stored value (in decimal)")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _StoredDecimalValue() As String
        Get
            Return Me.StoredDecimalValue
        End Get
    End Property

    <Description("Precision of value. Only supported for InputType: Decimal")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _NumericPrecision() As Integer
        Get
            Return Me.intPrecision
        End Get
        Set(ByVal Value As Integer)
            ' Negative precision is stored as 0, so the "_NumericPrecision > -1" tests in Text and
            ' isValid always hold.
            If Value <= -1 Then Value = 0
            Me.intPrecision = Value
        End Set
    End Property

    <Description("Number of digits. Only supported for InputType: Binary")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _BinaryDigits() As Integer
        Set(ByVal Value As Integer)
            ' Capped at 32. The setter also picks the input type from the width and overwrites any
            ' type set earlier: 12 gives USHORT, 20 gives UINTEGER, and 8 or less, including 0 and
            ' -1, gives BYTE.
            Me.intBinaryDigits = Value
            If Me.intBinaryDigits > 32 Then Me.intBinaryDigits = 32
            If Me.intBinaryDigits <= 8 Then
                ' Set the input type automatically to BYTE
                _InputDataType = enInputDataType.BYTE
            ElseIf Me.intBinaryDigits <= 16 Then
                ' Set the input type automatically to USHORT
                _InputDataType = enInputDataType.USHORT
            Else
                ' Set the input type automatically to UINTEGER
                _InputDataType = enInputDataType.UINTEGER
            End If
        End Set
        Get
            Return Me.intBinaryDigits
        End Get
    End Property

    <Description("Splits up the binary number into sections every x characters. Divider is a space. Only supported for InputType: Binary")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _BinarySpaceCharDividerPosition() As Integer
        Set(ByVal Value As Integer)
            ' A value of 0 or less turns spacing off in getBinaryDigitsAsString.
            Me.intBinarySpaceCharDividerPosition = Value
        End Set
        Get
            Return Me.intBinarySpaceCharDividerPosition
        End Get
    End Property

    <Description("Backcolor as indicator if an error occurs")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _BackColorError() As Color
        Get
            Return Me.colBackError
        End Get
        Set(ByVal Value As Color)
            Me.colBackError = Value
        End Set
    End Property

    <Description("Normal backcolor")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _BackColorNoError() As Color
        Get
            Return Me.colBackNoError
        End Get
        Set(ByVal Value As Color)
            Me.colBackNoError = Value
        End Set
    End Property

    <Description("Negativ Backgroundcolor")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _BackColorNegativ() As Color
        Get
            Return Me.colBackNegativ
        End Get
        Set(ByVal Value As Color)
            Me.colBackNegativ = Value
        End Set
    End Property

    <Description("TimeSpan for disabling error back color if an error occurs")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _TimeSpanWrongKeyError() As Integer
        Get
            Return Me.intTimeKeyError
        End Get
        Set(ByVal Value As Integer)
            ' Used as the error timer's Interval in milliseconds when startTimer runs, so it must
            ' be positive by then.
            Me.intTimeKeyError = Value
        End Set
    End Property

    <Description("Info about value exceeded error occured")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _ValueExceeded() As Boolean
        Get
            ' Reflects the last isValid or OnLeave result. startTimer clears it right after the
            ' error colour is painted.
            Return Me.ValueExceeded
        End Get
    End Property

    <Description("To round up/down a value do this value(like %x). Every integer under 1 is handelt as deactivated")> _
    <CategoryAttribute("UserDefined Settings")> _
    Public Property _RoundValue() As Integer
        Get
            Return Me.RoundInteger
        End Get
        Set(ByVal Value As Integer)
            ' Values below 2 turn rounding off and store 0. The steps 2 and 8 also turn it off.
            ' Any other step, for example 5, turns on rounding to multiples of that step in
            ' OnLeave.
            Me.RoundInteger = Value
            If Value < 2 Then 'Default
                Me.bRoundIntegerFunction = False
                Me.RoundInteger = 0
            Else
                Me.bRoundIntegerFunction = True
            End If

            If Value = 8 Or Value = 2 Or Value = 0 Then
                Me.bRoundIntegerFunction = False
                Me.iRoundInteger = 0
            End If
        End Set
    End Property

    Private Property ValueExceeded() As Boolean
        Get
            Return Me.bValueIncorrect
        End Get
        Set(ByVal Value As Boolean)
            Me.bValueIncorrect = Value
        End Set
    End Property

    Private Property RoundInteger() As Integer
        Get
            Return Me.iRoundInteger
        End Get
        Set(ByVal Value As Integer)
            Me.iRoundInteger = Value
        End Set
    End Property

    Private ReadOnly Property DecimalSeperator() As String
        Get
            ' Taken from the current culture on each read, for example "." under en-US and ","
            ' under de-DE. Text and isValid use it to find the fraction part.
            Return System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        End Get
    End Property

    Private ReadOnly Property GroupSeperator() As String
        Get
            ' The current culture's group separator, stripped from candidates before the integer
            ' parses and from the front of text.
            Return System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            Dim intPosSeperator As Integer

            ' Display just valid values
            If Value Is Nothing Then
                Value = ""
                ' A Nothing assignment returns at once, leaving the display and the stored value
                ' unchanged.
                Return
            End If

            ' Only one leading separator character is removed, for example ",123" becomes "123".
            If Value.StartsWith(Me.GroupSeperator) Then Value = Value.Remove(0, 1)

            ' Check if Value has to be separated into thousands
            If Me._DisplayNumberType = enNumberType.DECIMAL Then
                ' Check if Value has a decimal point
                intPosSeperator = Value.IndexOf(Me.DecimalSeperator)
                ' Check if the value includes a decimal point and Precision is enabled
                If intPosSeperator > -1 And Me._NumericPrecision > -1 Then
                    ' Extra decimals are cut off, not rounded. For "3.14159" at precision 2, the
                    ' separator is at 1 and 1+2+1 = 4 fits, so the result is "3" plus ".14".
                    ' Shorter text is left unchanged.
                    If Me._NumericPrecision > 0 Then
                        Dim strValue As String = Value
                        Try
                            ' Check if length of Value + Precision... 
                            If intPosSeperator + Me._NumericPrecision + 1 <= Value.Length Then
                                Value = Value.Substring(0, intPosSeperator) + _
                                    Value.Substring(intPosSeperator, Me._NumericPrecision + 1)
                            End If
                        Catch ex As Exception
                            Value = strValue
                        End Try
                    Else
                        ' At precision 0 the fraction is dropped, so "3.9" becomes "3". For ".5"
                        ' nothing remains, and the current stored value is used instead.
                        Value = Value.Substring(0, intPosSeperator)
                        If Value = "" Then Value = Me.StoredDecimalValue
                    End If
                End If

                ' isValid both checks and stores the value. The display then takes the formatted
                ' getter, so with grouping on "1234" is shown as "1,234". Invalid text leaves the
                ' display as it was.
                If isValid(Value) Then
                    Me.StoredDecimalValue = Value
                    MyBase.Text = Me.StoredDecimalValue
                End If
            Else
                ' Here Value is decimal text. It is stored first, then converted for display. For
                ' 10 with eight binary digits: "1010", padded to "00001010". isValid turns that
                ' back into "10" to check it. On failure the earlier decimal value is put back.
                Dim strPreviousDecimalValue As String = Me.strStoredDecimalValue
                Me.StoredDecimalValue = Value

                Dim strValue As String
                strValue = convertInput2Output(enNumberType.DECIMAL, Value, Me._DisplayNumberType)

                If Me._DisplayNumberType = enNumberType.BINARY Then
                    strValue = Me.getBinaryDigitsAsString(strValue)
                ElseIf Me.ShowLeadingZeroesForHex AndAlso _DisplayNumberType = enNumberType.HEXADECIMAL Then
                    ' Pads to two hex digits per data byte. For USHORT (2 bytes), 255 becomes
                    ' "FF", padded to "00FF".
                    Dim numBytes As Integer = getDataBytes()
                    If numBytes > 0 Then
                        strValue = strValue.PadLeft(numBytes * 2, "0"c)
                    End If
                End If

                If isValid(strValue) Then
                    MyBase.Text = strValue
                Else
                    Me.StoredDecimalValue = strPreviousDecimalValue
                End If
            End If

            ' Puts the caret after the last character with nothing selected.
            If Text.Length > 0 Then Me.Select(Text.Length, 0)
        End Set
    End Property

#End Region


#Region "\\\\ Methods / Events ///////////////////////////////////////////////////////////////////////"

    ''' <summary>
    ''' Runs the full leave path without focus moving, so limits, rounding, display rewrite and
    ''' events all happen on demand.
    ''' </summary>
    Public Sub checkValidity()
        Call Me.OnLeave(New EventArgs())
    End Sub

    ''' <summary>
    ''' Width is chosen as follows. When both Min and Max are non-zero, it is at least the binary
    ''' length of Max; for example, Min 1 and Max 200 give "11001000", 8 digits. Otherwise it is
    ''' _BinaryDigits, or, when that is 0 or less, the full width of the type from
    ''' getMaxNumberOfDigits. The padded text is then split into groups for display.
    ''' </summary>
    Private Function getBinaryDigitsAsString(ByVal strValue As String) As String
        If Me._DisplayNumberType = enNumberType.BINARY Then
            ' Determine the min number of digits. 
            Dim intNumberOfDigits As Integer = Me._BinaryDigits
            If Not Me._MaxValue = 0 And Not Me._MinValue = 0 Then
                Dim intMaxBinaryDigits As Integer = Me.convertInput2Output(enNumberType.DECIMAL, Me._MaxValue.ToString, enNumberType.BINARY).Length
                If intMaxBinaryDigits > intNumberOfDigits Then intNumberOfDigits = intMaxBinaryDigits
            Else

                If intNumberOfDigits <= 0 Then
                    intNumberOfDigits = Me.getMaxNumberOfDigits()
                End If
            End If
            ' With 16 digits and divider 8, 1010101011110000 gets spaces inserted at 8 and 0. Trim
            ' drops the leading one, giving 10101010 11110000. The first insert is at Length
            ' minus the divider. Text no longer than the divider gets no spaces.
            strValue = strValue.PadLeft(intNumberOfDigits, "0"c)

            ' A divider of 0 or less would give a zero Step, so spacing is only attempted for
            ' positive dividers.
            If Me._BinarySpaceCharDividerPosition > 0 Then
                For i As Integer = strValue.Length - Me._BinarySpaceCharDividerPosition To 0 Step -Me._BinarySpaceCharDividerPosition
                    strValue = strValue.Insert(i, " ")
                Next
            End If
            Return strValue.Trim(" "c)
        End If

        Return strValue
    End Function

    ''' <summary>
    ''' Besides returning the verdict, this has side effects. It resets the error state, snapshots
    ''' the stored value and sets the negative flag. On success it stores the value in decimal form
    ''' and repaints; on failure it restores the snapshot, raises EventGeneralInputError and starts
    ''' the error timer. It also resizes the font. Key presses and pastes call it on their
    ''' candidates, so an accepted candidate is stored before the key is applied. The snapshot comes
    ''' from the formatted getter, so a rollback can store "1,234" rather than "1234".
    ''' </summary>
    Private Function isValid(ByVal strValue As String) As Boolean
        bValid = True
        oInputError = enInputError.NOERROR
        strStoredDecimalValueTemp = Me.StoredDecimalValue

        ' Empty text is accepted before any storage, colour or digit handling, so clearing the box
        ' leaves the stored value as it was.
        If strValue.Equals("") OrElse strValue.Equals(String.Empty) Then
            Return True
        End If

        '// Strip negative sign temporarily
        If Me._AllowNegative And Not oInputDataType = enInputDataType.BYTE Then
            ' A lone minus sign is accepted so that a negative number can be typed one character
            ' at a time; BYTE gets no such exception.
            If strValue.Equals("-") Then
                Return True
            End If
        ElseIf Not Me._AllowNegative Then
            ' A leading minus marks the value invalid, but the checks below still run. If none of
            ' them fails, the error code raised stays NOERROR.
            If strValue.StartsWith("-") Then bValid = False
        End If

        ' Set to display as negative values if negative is true
        If Me._AllowNegative And Not oInputDataType = enInputDataType.BYTE And strValue.StartsWith("-") Then
            bValueIsNegative = True
        Else
            bValueIsNegative = False
        End If

        ' Strip group separator from the value if exists 
        '   (Required for byte, short, integer, single)
        If strValue.StartsWith(Me.GroupSeperator) Then strValue = strValue.Remove(0, 1)

        '   (Required for byte, short, integer, single)
        If Me._DisplayNumberType <> enNumberType.DECIMAL And strValue.Contains(" ") Then
            strValue = strValue.Replace(" ", "")
        End If

        Try
            ' Strip group separator from value before comparing
            If Not Me._DisplayNumberType = enNumberType.DECIMAL Then
                ' After this line the text is decimal, for example hex "FF" becomes "255". Bad
                ' digits throw FormatException (WRONGKEY) and values over 32 bits throw
                ' OverflowException (OVERFLOW).
                strValue = Me.convertInput2Output(Me._DisplayNumberType, strValue, enNumberType.DECIMAL)
            End If

            ' Each branch parses into a value that is thrown away, only to find out whether the
            ' text fits the type; parsing uses the current culture. The integer branches strip
            ' group separators before parsing.
            Select Case oInputDataType
                Case enInputDataType.SINGLE
                    Dim fDummy As Single = Single.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint
                    Dim dblDummy As Double = Double.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt
                    ' Decimal.Parse accepts group separators itself, so none are stripped here.
                    ' The precision check counts the separator and everything after it. With
                    ' precision 2, "1.234" gives ".234", 4 characters > 3, so it is invalid.
                    ' AndAlso keeps an earlier rejection of the minus sign.
                    Dim decDummy As Decimal = Decimal.Parse(strValue)

                    ' Check if precision was exceeded
                    If Me._DisplayNumberType = enNumberType.DECIMAL Then
                        ' Look for a decimal point in the string.
                        Dim posSeperator As Integer = strValue.IndexOf(Me.DecimalSeperator)
                        ' Is the point in the number AND precision is enabled
                        If posSeperator <> -1 And Me._NumericPrecision > -1 Then
                            ' The point is within the number.  Do we have enough
                            ' precision?  Precision is the digits after the point.
                            bValid = bValid AndAlso (strValue.Substring(posSeperator).Length <= Me._NumericPrecision + 1)
                        End If
                    End If
                Case enInputDataType.SHORT
                    Dim shtDummy As Short = Short.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.USHORT
                    Dim usDummy As UShort = UShort.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.INTEGER
                    Dim intDummy As Integer = Integer.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                    Dim uintDummy As UInteger = UInteger.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.LONG
                    Dim lngDummy As Long = Long.Parse(strValue.Replace(Me.GroupSeperator, ""))
                Case enInputDataType.BYTE
                    ' CInt rounds a fraction first, so "12.6" is accepted as 13 while the text
                    ' "12.6" is what gets stored. Values below 0 or above 255 fail Byte.Parse with
                    ' OVERFLOW. Non-numeric text fails in CInt and is reported as GENERAL, not
                    ' WRONGKEY.
                    Dim byteDummy As Byte = Byte.Parse(CStr(CInt(strValue.Replace(Me.GroupSeperator, ""))))
                Case Else
                    Dim intDummy As Integer = Integer.Parse(strValue.Replace(Me.GroupSeperator, ""))
            End Select

        Catch fEx As FormatException
            oInputError = enInputError.WRONGKEY
            bValid = False
        Catch ofEx As OverflowException
            oInputError = enInputError.OVERFLOW
            bValid = False
        Catch Ex As Exception ' Cover also IOExceptoin
            oInputError = enInputError.GENERAL
            bValid = False
        End Try


        ' The digit limit is _BinaryDigits for binary display and the type's full width otherwise.
        ' Types of 8 or more bytes get -1, which skips the check. The value is measured in the
        ' display radix without group separators. For BYTE in decimal the limit is 3, the length
        ' of "255".
        If oInputDataType <> enInputDataType.DOUBLE And oInputDataType <> enInputDataType.SINGLE Then
            ' Check if MaxNumerOfDigits was exceeded. If so, then return False.
            Me.intNumberOfDigits = CInt(IIf(Me._DisplayNumberType = enNumberType.BINARY, Me._BinaryDigits, Me.getMaxNumberOfDigits))
            Try
                Dim strNewVal As String = strValue.Replace(Me.GroupSeperator, "")
                If Me._DisplayNumberType <> enNumberType.DECIMAL Then
                    ' strValue is decimal by now, so it is converted back to the display radix
                    ' before measuring; "255" in binary is "11111111", 8 characters.
                    strNewVal = Me.convertInput2Output(enNumberType.DECIMAL, strValue, Me._DisplayNumberType)
                End If
                If intNumberOfDigits > -1 And strNewVal.Length > intNumberOfDigits Then
                    oInputError = enInputError.MAXNUMBEROFDIGITS
                    bValid = False
                End If

            Catch ex As Exception
                oInputError = enInputError.MAXNUMBEROFDIGITS
                bValid = False
            End Try
        End If

        ' Set before repainting so that changeBackColor on success and startTimer on failure both
        ' see this result.
        Me.ValueExceeded = Not bValid

        If bValid Then
            Me.StoredDecimalValue = strValue
            Me.changeBackColor()
        Else
            ' Recover previous Value 
            Me.StoredDecimalValue = Me.strStoredDecimalValueTemp
            RaiseEvent EventGeneralInputError(Me, oInputError)
            Me.startTimer()
        End If

        ' strValue is the decimal form here, so for non-decimal displays the font is sized for the
        ' decimal text.
        Me.changeTextSize(strValue)

        Return bValid

    End Function

    ''' <summary>
    ''' Bounds are inclusive: with Min 10 and Max 20, 20 passes and 21 fails. Text that CDbl cannot
    ''' convert returns False, which OnLeave treats as exceeding the limits.
    ''' </summary>
    Private Function checkLimits(ByVal strVal As String) As Boolean
        ' Check if ince min and max value, if min >= value >= max
        Dim dblVal As Double = 0
        Try
            dblVal = CDbl(strVal)
            ' if min and max not defined...
            If Me._IsMinMaxDefined Then
                If dblVal > Me._MaxValue Or dblVal < Me._MinValue Then Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Byte counts used for hex zero-padding and for getMaxNumberOfDigits. A count of 8 or more
    ''' turns the digit limit off. Types not listed count as 4 bytes.
    ''' </summary>
    Private Function getDataBytes() As Integer
        Dim intNumBytes As Integer = 0
        Select Case Me.oInputDataType
            Case enInputDataType.SINGLE            ' 4 bytes
                intNumBytes = 4
            Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint         ' 8 bytes
                intNumBytes = 8
            Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt        ' 12 bytes
                intNumBytes = 12
            Case enInputDataType.SHORT          ' 2 bytes
                intNumBytes = 2
            Case enInputDataType.USHORT         ' 2 bytes
                intNumBytes = 2
            Case enInputDataType.INTEGER        ' 4 bytes
                intNumBytes = 4
            Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl       ' 4 bytes
                intNumBytes = 4
            Case enInputDataType.LONG           ' 8 bytes
                intNumBytes = 8
            Case enInputDataType.BYTE           ' 1 byte
                intNumBytes = 1
            Case Else
                intNumBytes = 4
        End Select
        Return intNumBytes
    End Function

    ''' <summary>
    ''' Builds a string of ones, one per bit (2 bytes give 16 ones), reads it as binary and takes
    ''' the length of the result in the display radix. For USHORT: decimal 65535 gives 5, hex FFFF
    ''' gives 4, octal 177777 gives 6. Four bytes give 4294967295, 10 decimal digits. A negative
    ''' candidate adds one character for the sign.
    ''' </summary>
    Private Function getMaxNumberOfDigits() As Integer
        Dim intMaxDigits As Integer = -1
        Dim intNumBytes As Integer = 0
        Dim stbDummyString As New Text.StringBuilder

        intNumBytes = getDataBytes()
        Try
            If intNumBytes < 8 Then ' Value is less then highest 

                ' Convert Capacity into bits
                Dim iBits As Integer = intNumBytes * 8
                stbDummyString.Capacity = intNumBytes
                stbDummyString.Insert(0, "1", iBits)

                ' Get max length of highest possible output. Value will be from DISPLAY type of this class.
                intMaxDigits = convertInput2Output(enNumberType.BINARY, stbDummyString.ToString, _DisplayNumberType).Length

                ' Increase length for negative values
                If bValueIsNegative Then intMaxDigits += 1

            Else
                intMaxDigits = -1 ' -1 = disabled
            End If
        Catch ex As Exception
            intMaxDigits = -1
        End Try
        Return intMaxDigits
    End Function

    ''' <summary>
    ''' Accepts dblMin if it lies within the current input type's range; otherwise returns the type
    ''' minimum. Decimal-like types use Decimal's range converted to Double.
    ''' </summary>
    Friend Function calcMinLimit(ByVal dblMin As Double) As Double

        Dim dblVal As Double = 0

        Select Case Me.oInputDataType
            Case enInputDataType.SINGLE
                dblVal = getMinVal(dblMin, Single.MinValue, Single.MaxValue)
            Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint
                dblVal = getMinVal(dblMin, Double.MinValue, Double.MaxValue)
            Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt
                dblVal = getMinVal(dblMin, Decimal.MinValue, Decimal.MaxValue)
            Case enInputDataType.SHORT
                dblVal = getMinVal(dblMin, -32768, 32767)
            Case enInputDataType.USHORT
                dblVal = getMinVal(dblMin, System.UInt16.MinValue, System.UInt16.MaxValue)
            Case enInputDataType.INTEGER
                dblVal = getMinVal(dblMin, Integer.MinValue, Integer.MaxValue)
            Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                dblVal = getMinVal(dblMin, UInt32.MinValue, UInt32.MaxValue)
            Case enInputDataType.LONG
                dblVal = getMinVal(dblMin, Long.MinValue, Long.MaxValue)
            Case enInputDataType.BYTE
                dblVal = getMinVal(dblMin, 0, 255)
            Case Else
                dblVal = getMinVal(dblMin, Integer.MinValue, Integer.MaxValue)
        End Select
        Return dblVal
    End Function

    ''' <summary>
    ''' Returns just the lowest value of the current input type, with the same mapping of kinds to
    ''' types as the one-argument overload.
    ''' </summary>
    Friend Function calcMinLimit() As Double
        Dim dblVal As Double = 0
        Select Case Me.oInputDataType
            Case enInputDataType.SINGLE
                dblVal = Single.MinValue
            Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint
                dblVal = Double.MinValue
            Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt
                dblVal = Decimal.MinValue
            Case enInputDataType.SHORT
                dblVal = -32768
            Case enInputDataType.USHORT
                dblVal = UShort.MinValue
            Case enInputDataType.INTEGER
                dblVal = System.Int32.MinValue
            Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                dblVal = UInteger.MinValue
            Case enInputDataType.LONG
                dblVal = Long.MinValue
            Case enInputDataType.BYTE
                dblVal = 0
            Case Else
                dblVal = System.Int32.MinValue
        End Select
        Return dblVal
    End Function

    ''' <summary>
    ''' Accepts dblMax if it lies within the current input type's range; otherwise returns the type
    ''' maximum. For BYTE, -1 gives 255.
    ''' </summary>
    Friend Function calcMaxLimit(ByVal dblMax As Double) As Double
        Select Case Me.oInputDataType
            Case enInputDataType.SINGLE
                Return getMaxVal(dblMax, Single.MinValue, Single.MaxValue)
            Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint
                Return getMaxVal(dblMax, Double.MinValue, Double.MaxValue)
            Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt
                Return getMaxVal(dblMax, Decimal.MinValue, Decimal.MaxValue)
            Case enInputDataType.SHORT
                Return getMaxVal(dblMax, -32768, 32767)
            Case enInputDataType.USHORT
                Return getMaxVal(dblMax, System.UInt16.MinValue, System.UInt16.MaxValue)
            Case enInputDataType.INTEGER
                Return getMaxVal(dblMax, System.Int32.MinValue, System.Int32.MaxValue)
            Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                Return getMaxVal(dblMax, System.UInt32.MinValue, System.UInt32.MaxValue)
            Case enInputDataType.LONG
                Return getMaxVal(dblMax, Long.MinValue, Long.MaxValue)
            Case enInputDataType.BYTE
                Return getMaxVal(dblMax, 0, 255)
            Case Else
                Return getMaxVal(dblMax, Integer.MinValue, Integer.MaxValue)
        End Select
    End Function

    ''' <summary>
    ''' Returns just the highest value of the current input type; kinds not listed use
    ''' Integer.MaxValue.
    ''' </summary>
    Friend Function calcMaxLimit() As Double
        Select Case Me.oInputDataType
            Case enInputDataType.SINGLE
                Return Single.MaxValue
            Case enInputDataType.DOUBLE, enInputDataType.FloatingPoint
                Return Double.MaxValue
            Case enInputDataType.DECIMAL, enInputDataType.FixPoint, enInputDataType.Natural, enInputDataType.enmStromInt
                Return Decimal.MaxValue
            Case enInputDataType.SHORT
                Return 32767
            Case enInputDataType.USHORT
                Return System.UInt16.MaxValue
            Case enInputDataType.INTEGER
                Return System.Int32.MaxValue
            Case enInputDataType.UINTEGER, enInputDataType.enmArray, enInputDataType.Hexadecimal, enInputDataType.DezimalZahl
                Return System.UInt32.MaxValue ' 4294967295
            Case enInputDataType.LONG
                Return Long.MaxValue
            Case enInputDataType.BYTE
                Return 255
            Case Else
                Return Integer.MaxValue
        End Select
    End Function

    ''' <summary>
    ''' The result is dblMin when it lies in the type range and the type minimum otherwise. NaN
    ''' fails both comparisons and also gets the type minimum.
    ''' </summary>
    Private Function getMinVal(ByVal dblMin As Double, ByVal dblTypeMinVal As Double, ByVal dblTypeMaxVal As Double) As Double
        Dim dblDummy As Double = 0
        If dblMin >= dblTypeMinVal And dblMin <= dblTypeMaxVal Then
            ' MinValue is in range
            If dblMin > dblTypeMaxVal Then
                dblDummy = dblTypeMaxVal
            Else
                dblDummy = dblMin
            End If
        Else
            dblDummy = dblTypeMinVal
        End If
        Return dblDummy
    End Function

    ''' <summary>
    ''' The result is dblMax when it lies in the type range and the type maximum otherwise. NaN also
    ''' gets the type maximum.
    ''' </summary>
    Private Function getMaxVal(ByVal dblMax As Double, ByVal dblTypeMinVal As Double, ByVal dblTypeMaxVal As Double) As Double
        Dim dblDummy As Double = 0
        If dblMax >= dblTypeMinVal And dblMax <= dblTypeMaxVal Then
            ' MaxValue is in range
            If dblMax < dblTypeMinVal Then
                dblDummy = dblTypeMinVal
            Else
                dblDummy = dblMax
            End If
        Else
            dblDummy = dblTypeMaxVal
        End If
        Return dblDummy
    End Function

    ''' <summary>
    ''' The error colour takes priority over the negative colour, which takes priority over the
    ''' normal colour. The choice depends on ValueExceeded and bValueIsNegative as the last
    ''' validation left them.
    ''' </summary>
    Private Sub changeBackColor()
        If Me._ValueExceeded Then
            MyBase.BackColor = Me.colBackError
        Else
            If Me.bValueIsNegative Then
                MyBase.BackColor = Me.colBackNegativ
            Else
                MyBase.BackColor = Me.colBackNoError
            End If
        End If
    End Sub

    Private Sub changeTextSize(ByVal strValue As String)
        ' Wird aufgerufen um die TextGröße zu berechnung, und das Textfeld somit korrekt hoch und wieder zurück zu setzen
        Dim sngSize As Single = Me.getFontSize(strValue)
        ' A new font is created only when the fitted size differs from the current one. It is
        ' built from the family and size alone, so it uses the regular style.
        If sngSize = MyBase.Font.Size Then Return
        Dim fTempFont As New Font(MyBase.Font.FontFamily, sngSize)
        MyBase.Font = fTempFont
    End Sub

    ''' <summary>
    ''' Starts at the standard font and tries sizes 0.25 pt apart until the text is strictly
    ''' narrower than the control. From 8.25 pt that is 8.25, 8.0, 7.75 and so on. Temporary fonts
    ''' are disposed and the standard font never is. If nothing down to 5.5 fits, 5.5 is returned.
    ''' </summary>
    Private Function getFontSize(ByVal strValue As String) As Single
        ' Übergabe-Paramter ist der Textinhalt, dessen benötigte Breite gemessen werden soll.
        Dim sngWidth As Single = MyBase.Width
        Dim fFont As Font = fStandardFont

        Dim sngTextWith As Single
        Do
            ' Benötigte Breite messen
            sngTextWith = TextRenderer.MeasureText(strValue, fFont).Width

            ' Ist der Text breiter als die maximale Breite,
            ' wird die Schriftart neu deklariert, mit kleinerer
            ' Schriftgröße, danach wird der Text nochmals gemessen
            ' und seine Breite mit der maximalen Breite verglichen.
            If sngWidth > sngTextWith Then
                Dim sngSize As Single = fFont.Size
                If fFont IsNot fStandardFont Then fFont.Dispose()
                Return sngSize
                ' Der Text ist nicht breiter als die maximal Breite,
                ' es kann aufgehört werden.
            End If

            Dim fNextFont As Font = New Font(fFont.FontFamily, CSng(fFont.Size - 0.25))
            If fFont IsNot fStandardFont Then fFont.Dispose()
            fFont = fNextFont

        Loop While fFont.Size >= sMinFontSize

        If fFont IsNot fStandardFont Then fFont.Dispose()
        Return 5.5
    End Function

    Private Function calcRoundInteger(ByRef strValue As String) As Boolean

        ' Nothing is rounded unless a step of at least 2 is set and switched on by _RoundValue.
        If Me.iRoundInteger < 2 Or Me.bRoundIntegerFunction = False Then Return False

        Dim strNewValue As String
        ' Rounds the quotient to even, then scales it back. With a step of 5: 12 gives 2.4, so 10;
        ' 12.5 gives 2.5, so 10; 17.5 gives 3.5, so 20.
        strNewValue = CStr(Math.Round(CDec(strValue) / Me.iRoundInteger, MidpointRounding.ToEven) * Me.iRoundInteger)
        ' The rounded value replaces the ByRef argument only if it stays inside the min/max
        ' limits; otherwise the caller's value is left alone.
        If checkLimits(strNewValue) Then
            strValue = strNewValue
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Runs the displayed text through isValid, with all its side effects, and raises
    ''' EventValidUserInput only when it passes.
    ''' </summary>
    Private Sub doRaiseValidUserInputEvent(ByVal strNewValue As String)

        If strNewValue.StartsWith(Me.GroupSeperator) Then strNewValue = strNewValue.Remove(0, 1)

        Dim blnValid As Boolean = Me.isValid(strNewValue)
        If blnValid Then RaiseEvent EventValidUserInput(Me, strNewValue, Not blnValid)

    End Sub

#End Region


#Region "\\\\ Overrides Events ///////////////////////////////////////////////////////////////////////"

    ''' <summary>
    ''' Runs the leave logic before the base raises Validating, so Validating handlers see the final
    ''' value. WinForms raises Leave before Validating, so a focus change runs OnLeave twice.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        Me.OnLeave(New EventArgs())
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        ' Selects everything on entry so the first keystroke replaces the whole value.
        Me.SelectAll()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        ' Display Zero if field is empty
        ' Strip off the GroupSeperator if it is still in the value
        If MyBase.Text.StartsWith(Me.GroupSeperator) Then MyBase.Text = MyBase.Text.Remove(0, 1)

        If Not MyBase.Text = "" Then
            ' Text that fails validation is cleared. Valid decimal text that parses as zero, such
            ' as "0.00", is shown as "0".
            If Not Me.isValid(MyBase.Text) Then
                MyBase.Text = ""
            ElseIf Me._DisplayNumberType = enNumberType.DECIMAL Then
                Try
                    If Double.Parse(MyBase.Text) = 0 Then MyBase.Text = "0"

                Catch ex As Exception
                    ' Just in case text contains invalid value
                    MyBase.Text = Me.StoredDecimalValue
                    Try
                        If Double.Parse(MyBase.Text) = 0 Then MyBase.Text = "0"
                    Catch ex1 As Exception
                        ' Just make sure no errors occur if text is even invalid.
                        MyBase.Text = ""
                    End Try
                End Try
            Else
                Try
                    ' For non-decimal displays the zero test uses the stored decimal value,
                    ' because the display text may not parse as a Double.
                    If Double.Parse(Me.StoredDecimalValue) = 0 Then MyBase.Text = "0"

                Catch ex As Exception
                    ' Just in case text contains invalid value
                    MyBase.Text = ""
                End Try
            End If
        End If

        ' Strip off GroupSeperator, if it is an integral part
        Dim strValue As String
        ' Set Text for Exception handling...
        strValue = Me.Text
        Dim ValueExceeded As Boolean = False

        Try
            If Not Me._DisplayNumberType = enNumberType.DECIMAL Then
                ' Converts the display to decimal with binary grouping spaces removed, for example
                ' "0000 1010" becomes "10", so the limits are checked in decimal.
                strValue = convertInput2Output(Me._DisplayNumberType, Me.Text.Replace(" ", ""), enNumberType.DECIMAL)
            End If
            ' This local variable shadows the ValueExceeded property; it is copied into the
            ' property further down.
            ValueExceeded = Not Me.checkLimits(strValue)
        Catch ex As Exception
            ValueExceeded = True
        End Try

        Dim shouldBetmpValue As String
        If Not ValueExceeded Then
            shouldBetmpValue = Me.StoredDecimalValue
            ' Rounding works on the stored value. When it succeeds, the rounded text replaces
            ' strValue and becomes the value stored next.
            Dim exceeded As Boolean = Me.calcRoundInteger(shouldBetmpValue)
            Me.StoredDecimalValue = shouldBetmpValue
            If exceeded Then
                strValue = Me.StoredDecimalValue
            End If
        End If

        If Not ValueExceeded Then
            ' Stores the accepted value in decimal. A decimal display then shows the formatted
            ' getter, for example "1,234.50" with grouping on and precision 2.
            Me.StoredDecimalValue = strValue

            If Me._DisplayNumberType = enNumberType.DECIMAL Then
                ' No conversion necessary
                MyBase.Text = Me.StoredDecimalValue
            Else
                ' Conversion necessary
                Dim strOutputValue As String
                ' Rebuilds the non-decimal display the same way the Text setter does, with binary
                ' grouping or hex zero-padding.
                strOutputValue = convertInput2Output(enNumberType.DECIMAL, Me.StoredDecimalValue, Me._DisplayNumberType)
                If Me._DisplayNumberType = enNumberType.BINARY Then
                    strOutputValue = Me.getBinaryDigitsAsString(strOutputValue)
                ElseIf Me.ShowLeadingZeroesForHex AndAlso _DisplayNumberType = enNumberType.HEXADECIMAL Then
                    Dim numBytes As Integer = getDataBytes()
                    If numBytes > 0 Then
                        strOutputValue = strOutputValue.PadLeft(numBytes * 2, "0"c)
                    End If
                End If
                MyBase.Text = strOutputValue
            End If
            RaiseEvent EventInputOKClearError(Me)
        Else
            ' A value outside the limits is replaced by the last stored value, converted to the
            ' display radix without grouping or padding.
            If Me._DisplayNumberType = enNumberType.DECIMAL Then
                MyBase.Text = Me.StoredDecimalValue
            Else
                MyBase.Text = Me.convertInput2Output(enNumberType.DECIMAL, Me.StoredDecimalValue, Me._DisplayNumberType)
            End If
            RaiseEvent EventValueExeedsLimits(Me, True)
        End If

        ' Check min / max limits
        ' Only allow user to enter value if input value is within MIN and MAX defined range.
        Me.ValueExceeded = ValueExceeded
        Me.changeBackColor()

        ' An empty box always gets the normal colour, even right after an error.
        If MyBase.Text Is Nothing Or MyBase.Text = "" Then
            MyBase.BackColor = Me.colBackNoError
        End If

        If Me.Text.Length > 0 Then Me.Select(Me.Text.Length, 0)

        RaiseEvent EventOnLeave(Me)

        Call MyBase.OnLeave(e)
    End Sub

    ''' <summary>
    ''' Validation runs before the base raises TextChanged, so EventValidUserInput handlers run
    ''' before TextChanged handlers. Text that OnLeave writes is checked again here.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Call doRaiseValidUserInputEvent(Me.Text)
        Call MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim chKeyChar As Char = e.KeyChar

        ' Control characters such as Backspace and Ctrl combinations pass without a check.
        If Not Char.IsControl(chKeyChar) Then
            ' A space is always refused, so binary grouping spaces never come from the keyboard.
            If chKeyChar.ToString = " " Then ' Space key should not be allowed
                e.Handled = True
                Exit Sub
            Else
                ' Build test value including new key entered.
                Dim strValue As String = Me.Text.Substring(0, Me.SelectionStart) + chKeyChar.ToString + _
                     Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)

                ' Strip off the GroupSeperator if it is still in the value
                If strValue.StartsWith(Me.GroupSeperator) Then strValue = strValue.Remove(0, 1)

                ' Test constructed value
                If Not Me.isValid(strValue) Then e.Handled = True
            End If
        End If

        ' Setting Handled before the base call stops the TextBox from inserting a refused
        ' character.
        MyBase.OnKeyPress(e)
    End Sub

    Private Sub EnhancedTextbox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' Enter commits the value through the leave logic while focus stays in the box.
            Case Keys.Enter : Me.OnLeave(New EventArgs())
        End Select
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Only Ctrl+V and Shift+Insert are checked; returning True for a refused paste swallows
        ' the key so nothing is inserted.
        If keyData = (Keys.Control Or Keys.V) OrElse keyData = (Keys.Shift Or Keys.Insert) Then
            Dim iData As IDataObject = Nothing
            Dim strValue As String = ""
            Try
                ' Retrieve current clipboard data
                iData = Clipboard.GetDataObject()
                ' Construct new possible text value from current and clipboard value
                strValue = MyBase.Text.Substring(0, Me.SelectionStart) + DirectCast(iData.GetData(DataFormats.Text), String) + _
                     MyBase.Text.Substring(Me.SelectionStart + MyBase.SelectionLength)

            Catch ex As Exception
                ' Do nothing. iData = nothing
            End Try
            ' Strip off the GroupSeperator if it is still in the value
            If strValue.StartsWith(Me.GroupSeperator) Then strValue = strValue.Remove(0, 1)

            ' Test constructed value
            If Not Me.isValid(strValue) Then Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        ' Refits the font to the new width and repaints the background using the last validation
        ' state.
        Me.changeBackColor()
        Me.changeTextSize(Me.Text)
        MyBase.OnSizeChanged(e)
    End Sub

#End Region

#Region "\\\\ Key check / Timer /////////////////////////////////////////////////////////////////////"

    ''' <summary>
    ''' Each of the four blocks overwrites e.Handled on its own, so for a given character only the
    ''' last block that applies decides. Backspace and Space are set to False in every block. "." is
    ''' let through by the last block only while Text has no ".".
    ''' </summary>
    Private Sub checkKey(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsNumber(e.KeyChar) Then
            If e.KeyChar = Chr(Keys.Back) Then
                e.Handled = False
            ElseIf e.KeyChar = Chr(Keys.Space) Then
                e.Handled = False
            Else : e.Handled = True
            End If
        End If

        If Not Char.IsLetter(e.KeyChar) Then
            If e.KeyChar = Chr(Keys.Back) Then
                e.Handled = False
            ElseIf e.KeyChar = Chr(Keys.Space) Then
                e.Handled = False
            Else : e.Handled = True
            End If
        End If

        If Not Char.IsLetterOrDigit(e.KeyChar) Then
            If e.KeyChar = Chr(Keys.Back) Then
                e.Handled = False
            ElseIf e.KeyChar = Chr(Keys.Space) Then
                e.Handled = False
            Else : e.Handled = True
            End If
        End If

        If Not Char.IsNumber(e.KeyChar) Then
            If e.KeyChar = Chr(Keys.Back) Then
                e.Handled = False
            ElseIf e.KeyChar = Chr(Keys.Space) Then
                e.Handled = False
            ElseIf e.KeyChar = "."c Then
                If Me.Text.Contains(".") Then
                    e.Handled = True
                Else
                    e.Handled = False
                End If
            Else : e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' isValid has just set ValueExceeded to True, so this repaint shows the error colour. The flag
    ''' is then cleared so that the tick's repaint brings back the normal or negative colour.
    ''' </summary>
    Private Sub startTimer()
        ' After an error, set the color back to normal
        Call Me.changeBackColor()
        Me.ValueExceeded = False

        Me.tmrError.Interval = Me.intTimeKeyError
        Me.tmrError.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer on its first tick so the error colour is shown only once per error.
    ''' </summary>
    Private Sub eventErrorTimer(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrError.Tick
        Me.tmrError.Stop()
        Me.changeBackColor()

        RaiseEvent EventInputOKClearError(Me)
    End Sub

#End Region

#Region "\\\\ Convert input number to binary and output ////////////////////////////////////"

    ''' <summary>
    ''' A leading "-" sends the value through the signed 32-bit path; anything else goes through the
    ''' unsigned one. For example, DECIMAL "255" gives HEX "FF" and DECIMAL "-1" gives HEX
    ''' "FFFFFFFF". Decimal fractions are rounded by CULng or CLng, so "12.7" gives 13.
    ''' </summary>
    Protected Function convertInput2Output(ByVal inputType As enNumberType, ByVal strInputValue As String, ByVal outputType As enNumberType) As String
        If strInputValue.StartsWith("-") = True Then
            Dim binaryVal2 As Integer = Me.convInput2BinarySigned(strInputValue, inputType)
            Return convBinary2OutputSigned(binaryVal2, outputType)
        Else
            Dim binaryVal As UInteger = Me.convInput2Binary(strInputValue, inputType)
            Return convBinary2Output(binaryVal, outputType)
        End If
    End Function

    ''' <summary>
    ''' Parses in the given radix into 64 bits, then rejects anything above UInteger.MaxValue. For
    ''' example, hex "100000000" throws OverflowException.
    ''' </summary>
    Private Function convInput2Binary(ByVal strInputValue As String, ByVal oNumberType As enNumberType) As UInteger
        Dim lngVal As ULong = 0
        Select Case oNumberType
            Case enNumberType.HEXADECIMAL
                lngVal = Convert.ToUInt64(strInputValue, 16)
            Case enNumberType.DECIMAL
                lngVal = CULng(strInputValue)
            Case enNumberType.OCTAL
                lngVal = Convert.ToUInt64(strInputValue, 8)
            Case enNumberType.BINARY
                lngVal = Convert.ToUInt64(strInputValue, 2)
        End Select

        If lngVal > System.UInt32.MaxValue Then
            Throw New OverflowException("Value is too large. Please revise!")
        End If

        Return CUInt(lngVal)

    End Function

    ''' <summary>
    ''' Only the DECIMAL case accepts a leading minus; Convert with base 16, 8 or 2 throws
    ''' ArgumentException for it, which isValid reports as GENERAL. Values below Integer.MinValue
    ''' pass the upper check and overflow in CInt.
    ''' </summary>
    Private Function convInput2BinarySigned(ByVal strInputValue As String, ByVal oNumberType As enNumberType) As Integer
        Dim llVal As Long = 0
        Select Case oNumberType
            Case enNumberType.HEXADECIMAL
                llVal = Convert.ToInt64(strInputValue, 16)
            Case enNumberType.DECIMAL
                llVal = CLng(strInputValue)
            Case enNumberType.OCTAL
                llVal = Convert.ToInt64(strInputValue, 8)
            Case enNumberType.BINARY
                llVal = Convert.ToInt64(strInputValue, 2)
        End Select

        If llVal > Integer.MaxValue Then
            Throw New OverflowException("Value is too large. Please revise!")
        End If

        Return CInt(llVal)

    End Function

    Private Function convBinary2Output(ByVal intCurrentValue As UInteger, ByVal oTargetNumberType As enNumberType) As String
        Dim strTarget As String = ""
        Select Case oTargetNumberType
            Case enNumberType.HEXADECIMAL
                ' Widening to Long keeps values above Integer.MaxValue unsigned in the output, so
                ' 4294967295 gives "FFFFFFFF". Hex letters are upper-cased.
                strTarget = System.Convert.ToString(CLng(intCurrentValue), 16).ToUpper()
            Case enNumberType.DECIMAL
                strTarget = System.Convert.ToString(CLng(intCurrentValue), 10)
            Case enNumberType.OCTAL
                strTarget = System.Convert.ToString(CLng(intCurrentValue), 8)
            Case enNumberType.BINARY
                strTarget = System.Convert.ToString(CLng(intCurrentValue), 2)
        End Select
        ' An empty result only arises for a target radix outside the four cases; the exception is
        ' caught by the callers' general catches.
        If strTarget = String.Empty Then Throw New NullReferenceException
        Return strTarget
    End Function

    Private Function convBinary2OutputSigned(ByVal intCurrentValue As Integer, ByVal oTargetNumberType As enNumberType) As String
        Dim strTarget As String = ""
        Select Case oTargetNumberType
            Case enNumberType.HEXADECIMAL
                ' Non-decimal output of a negative Integer is its 32-bit two's complement. For -1:
                ' hex "FFFFFFFF", octal "37777777777", binary 32 ones. Decimal output keeps the
                ' minus sign.
                strTarget = System.Convert.ToString(intCurrentValue, 16).ToUpper()
            Case enNumberType.DECIMAL
                strTarget = System.Convert.ToString(intCurrentValue, 10)
            Case enNumberType.OCTAL
                strTarget = System.Convert.ToString(intCurrentValue, 8)
            Case enNumberType.BINARY
                strTarget = System.Convert.ToString(intCurrentValue, 2)
        End Select
        If strTarget = String.Empty Then Throw New NullReferenceException
        Return strTarget
    End Function

#End Region


End Class
