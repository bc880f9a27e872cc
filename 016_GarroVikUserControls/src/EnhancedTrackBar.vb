' Combines a numeric EnhancedTextbox, a TrackBar and three EnhancedLabel captions into one
' control, and keeps the typed value and the slider position in step. Most numeric properties pass
' straight through to the inner textbox. Changes to the limits, precision, sign permission or
' inversion are copied into the TrackBar range by setMinMaxTrackBarLimits, which scales each value
' by 10^precision into integer ticks and negates it when the slider is inverted. Typed input
' reaches the slider through EventValidUserInputIETBox and getTBarValue, and slider moves reach
' the text through the Scroll and ValueChanged handlers and getETBoxValue; bLockValueChange keeps
' the two directions from feeding each other. With precision zoom on, a mouse press narrows the
' range around the thumb, a System.Timers.Timer shifts that window while the thumb rests on an
' end, and releasing the mouse restores the full range.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Timers

''' <summary>
''' Kombination von EnhancedTextbox und SimpleTrackbar
''' </summary>
''' <remarks></remarks>
Partial Public Class EnhancedTrackbar

#Region "Propertys"


    ''' <summary>
    ''' These events re-raise the inner textbox's events of the same name, but pass this control as
    ''' the sender instead of the textbox, so subscribers see the composite control.
    ''' </summary>
    Public Event EventValueExeedsLimits(ByVal oTB As Object, ByVal bOnLeave As Boolean)
    Public Event EventGeneralInputError(ByVal oTB As Object, ByVal oEnumInputError As EnhancedTextbox.enInputError)
    Public Event EventInputOKClearError(ByVal oTB As Object)

    ''' <summary>
    ''' Raised whenever the inner textbox reports its own leave event; the slider handlers do not
    ''' raise it themselves.
    ''' </summary>
    Public Event EventOnLeave(ByVal oTB As Object)  ' Arbeits-Event
    ''' <summary>
    ''' Raised after the slider has been synchronised to the typed value; the string argument is the
    ''' textbox's stored decimal value, not the raw text the textbox reported.
    ''' </summary>
    Public Event EventValidUserInput(ByVal oTB As Object, ByVal strChangedValue As String, ByVal bExceedDataDefinition As Boolean)


    'Felder
    Private intInnerDistance As Integer = 0         'Abstand zw. dem internen Textfeld und Trackbar
    ''' <summary>
    ''' Pixel offset that doResize subtracts from the label positions. It pulls the labels 8 px up
    ''' into the trackbar's lower area and 8 px in from its ends.
    ''' </summary>
    Private intLableBorderCorrection As Integer = 8

    Private bReadonly As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard for doPerformLayout. Setting MinimumSize or Size there raises Layout
    ''' again, and that would call doPerformLayout recursively without this flag.
    ''' </summary>
    Private bLock As Boolean = False
    ''' <summary>
    ''' Set while one side (text or slider) is writing into the other. When _TrackBarLimitBehavior
    ''' is True, the Scroll, ValueChanged and valid-input handlers return early while it is set.
    ''' </summary>
    Private bLockValueChange As Boolean = False


    Private bInvertSlider As Boolean = False
    Private bAutoSize As Boolean = False
    Private bRangeInverted As Boolean = False
    ''' <summary>
    ''' Read by the constructor, doPerformLayout and doResize to show the zoom row, reserve its
    ''' height and place its buttons.
    ''' </summary>
    Private bShowZoomButtons As Boolean = False

    ''' <summary>
    ''' Shared draw mode for all three labels; doPerformLayout and doResize branch on Normal versus
    ''' Left/Right.
    ''' </summary>
    Private oTextDrawMode As EnhancedLabel.TextDrawModeEnum = EnhancedLabel.TextDrawModeEnum.Left
    Private colTrackBarErrorBackColor As Color = Color.OrangeRed
    Private colTrackBarNoErrorBackColor As System.Drawing.Color = Color.WhiteSmoke
    Private strMinTitle As String = "Min"
    Private strMidTitle As String = "Mid"
    Private strMaxTitle As String = "Max"
    Private bShowEnhancedTextbox As Boolean = True
    Private bShowLabels As Boolean = True
    ''' <summary>
    ''' Backs _TrackBarLimitBehavior, which decides whether bLockValueChange suppresses the feedback
    ''' between slider and text.
    ''' </summary>
    Private bTrackBarLimitBehavior As Boolean = True
    ''' <summary>
    ''' Number of tick intervals between the range ends; the value -1 hides ticks, and the setter
    ''' maps every negative input to -1.
    ''' </summary>
    Private intDisplayedTickFrequency As Integer = 1
    Private bUseTitleDoubleClick As Boolean = True
    Private bPrecisionZoom As Boolean = False

    ''' <summary>
    ''' Fallback tick bounds used by the parameterless setMinMaxTrackBarLimits when the input type's
    ''' own limits are wider. They are divided by 10^precision there, so with precision 2 they
    ''' become -9999999.99 and 9999999.99 in value units.
    ''' </summary>
    Private intMinValueForTBarIfNotDefined As Integer = -999999999
    Private intMaxValueForTBarIfNotDefined As Integer = 999999999

    Private bDisposed As Boolean = False


#End Region

#Region "Initialic"

    ''' <summary>
    ''' Kombination von EnhancedTextbox und SimpleTrackbar
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' InitializeComponent must run before anything touches the inner textbox, trackbar, labels
        ' or zoom controls, because every later step here uses them.
        MyBase.New()

        '// Initializes the Visual Studio user control
        InitializeComponent()

        'Options
        DoubleBuffered = True
        ' UserPaint together with AllPaintingInWmPaint and OptimizedDoubleBuffer makes the control
        ' paint itself in one buffered pass; UpdateStyles applies the new style bits to the
        ' existing window.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        UpdateStyles()


        'Defaultwerte
        Me._MinValue = 0
        ' Both limits at 0 is the "no range" state described on _MinValue/_MaxValue.
        ' OnCreateControl sees the equal values and derives real limits from the input type.
        Me._MaxValue = 0

        'Farben
        Me.BackColor = _TrackbarBackColorNoError

        'Zoom
        lbZoomFactor.Visible = bShowZoomButtons
        ' The zoom controls start hidden or shown according to bShowZoomButtons; doPerformLayout
        ' adds their height only in the shown case.
        btZoomPlus.Visible = bShowZoomButtons
        btZoomMinus.Visible = bShowZoomButtons

    End Sub

    Protected Overrides Sub Finalize()
        ' Calls the inherited Dispose(Boolean) with False, so only unmanaged cleanup runs during
        ' finalisation.
        Me.Dispose(False)
        MyBase.Finalize()
    End Sub

    Public Overloads Sub Dispose()
        ' Suppressing finalisation first means Finalize will not call Dispose a second time after
        ' this explicit disposal.
        GC.SuppressFinalize(Me)
        Me.Dispose(True)
    End Sub

#End Region

    ''' <summary>
    ''' Exposes the inner TrackBar itself, so callers can reach members this wrapper does not pass
    ''' through.
    ''' </summary>
    Public ReadOnly Property InnerTrackbarExport() As TrackBar
        Get
            Return InnerTrackBar
        End Get
    End Property

    ''' <summary>
    ''' Exposes the inner EnhancedTextbox itself, for the same purpose as InnerTrackbarExport.
    ''' </summary>
    Public ReadOnly Property InnerEnhTextboxExport() As EnhancedTextbox
        Get
            Return InnerEnhancedTextbox
        End Get
    End Property

    ''' <summary>
    ''' When True, each user scroll on the slider also raises Validating on this control, after the
    ''' text has been updated and checked.
    ''' </summary>
    Public Property ValidatingOnScroll As Boolean = False

#Region "Properties"


#Region "Enhanced TextBox"

    ''' <summary>
    ''' Numerischer Eingabe-Typ
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Sets the numeric input type"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _InputDataType() As EnhancedTextbox.enInputDataType
        Get
            Return Me.InnerEnhancedTextbox._InputDataType
        End Get
        Set(ByVal value As EnhancedTextbox.enInputDataType)
            Me.InnerEnhancedTextbox._InputDataType = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt die Anzeigeformatierung des gespeicherten Wertes an. ACHTUNG
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Sets the display type of the value (Note: InputDataType must be set first"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _DisplayNumberType() As EnhancedTextbox.enNumberType
        Get
            Return Me.InnerEnhancedTextbox._DisplayNumberType
        End Get
        Set(ByVal value As EnhancedTextbox.enNumberType)
            Me.InnerEnhancedTextbox._DisplayNumberType = value
        End Set
    End Property

    ''' <summary>
    ''' Schneller Zugriff ob mindesens Min- oder Max- berücksichtigt werden. Können bei entspr. Typ aufgehoben werden
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("Are min. and max. value defined"), CategoryAttribute("UserDefined Settings")> Public ReadOnly Property _IsMinMaxDefined() As Boolean
        Get
            ' Reported by the textbox. It decides whether the limit setters rebuild the trackbar
            ' range, and setMinMaxTrackBarLimits disables the slider while it is False.
            Return Me.InnerEnhancedTextbox._IsMinMaxDefined
        End Get
    End Property

    ''' <summary>
    ''' Hier kann ein Max-Wert angegeben werden. Muss kleiner als das Maximum des InputTypes sein und größer als MinValue. Steht MaxValue und MinValue auf "0", dann wird dieser Bereich nicht berücksichtigt.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Sets the maximum value. It must be higher than MinValue and less than the maximum allowed value of InputType. When both, MinValue and MaxValue are set to 0, then they are ignored."), CategoryAttribute("UserDefined Settings")> Public Overloads Property _MaxValue() As Double
        Get
            Return Me.InnerEnhancedTextbox._MaxValue
        End Get
        Set(ByVal value As Double)
            ' The textbox receives the new maximum first, so _IsMinMaxDefined already reflects it
            ' before the trackbar range is rebuilt from the current minimum and the new value.
            Dim dblMaxOld As Double = Me.InnerEnhancedTextbox._MaxValue


            Me.InnerEnhancedTextbox._MaxValue = value
            If _IsMinMaxDefined Then
                setMinMaxTrackBarLimits(Me._MinValue, value)
                Try
                    ' Only getTBarValue's side effect is used here: it colours the control's
                    ' background with the error colour when the stored value falls outside the new
                    ' tick range. The thumb itself is not moved by this call.
                    getTBarValue(CDbl(Me.InnerEnhancedTextbox._StoredDecimalValue))
                Catch exp As Exception
                    ' Reached when the stored value cannot be converted, for example empty text.
                    ' The thumb is put on the tick that stands for the lowest value: Minimum
                    ' normally, or Maximum when inverted, because ticks are negated then.
                    Me.TrackbarValue = CInt(IIf(Me._InvertSlider, Me.InnerTrackBar.Maximum, Me.InnerTrackBar.Minimum))
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hier kann ein Min-Wert angegeben werden. Muss größer als das Minimum des InputTypes sein und größer als MaxValue. Steht MaxValue und MinValue auf "0", dann wird dieser Bereich nicht berücksichtigt.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Sets the minimum value. It must be less than MaxValue and higher than the minimum allowed value of InputType. When both, MinValue and MaxValue are set to 0, then they are ignored."), CategoryAttribute("UserDefined Settings")> Public Overloads Property _MinValue() As Double
        Get
            Return Me.InnerEnhancedTextbox._MinValue
        End Get
        Set(ByVal value As Double)
            Dim dblMinOld As Double = Me.InnerEnhancedTextbox._MinValue

            ' Same sequence as the _MaxValue setter: textbox first, then the range is rebuilt from
            ' the new minimum and the current maximum, then the background is recoloured.
            Me.InnerEnhancedTextbox._MinValue = value
            If _IsMinMaxDefined Then
                setMinMaxTrackBarLimits(value, Me._MaxValue)
                Try
                    getTBarValue(CDbl(Me.InnerEnhancedTextbox._StoredDecimalValue))
                Catch exp As Exception
                    Me.TrackbarValue = CInt(IIf(Me._InvertSlider, Me.InnerTrackBar.Maximum, Me.InnerTrackBar.Minimum))
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Negativwerte sind auch erlaubt - Bei InputType.ByteNumber nicht möglich 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Allows negative values. Not supported for InputType: Byte"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _AllowNegative() As Boolean
        Get
            Return Me.InnerEnhancedTextbox._AllowNegative
        End Get
        Set(ByVal value As Boolean)
            Dim oldValue As Boolean = Me.InnerEnhancedTextbox._AllowNegative

            ' The range is rebuilt only when the permission actually changed.
            ' setMinMaxTrackBarLimits raises negative limits to 0 while negatives are not allowed,
            ' so turning the flag off can shrink the slider range.
            Me.InnerEnhancedTextbox._AllowNegative = value
            If oldValue <> value And _IsMinMaxDefined Then
                setMinMaxTrackBarLimits(Me._MinValue, Me._MaxValue)
            End If


        End Set
    End Property


    ''' <summary>
    ''' Gespeicherter Wert (in Dez.)
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("Stored value (in decimal)"), CategoryAttribute("UserDefined Settings")> Public ReadOnly Property _StoredValue() As String
        Get
            ' Decimal text as stored by the textbox. getTBarValue and the valid-input handler
            ' convert this string with CDbl.
            Return Me.InnerEnhancedTextbox._StoredDecimalValue
        End Get
    End Property


    ''' <summary>
    ''' Gibt die Precision (Anzahl der Nachkommastellen) in Basis 10 an. Bei Nicht-Bytewerten sinnvoll.
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("Precision of value. Only supported for InputType: Decimal"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _NumericPrecision() As Integer
        Get
            Return Me.InnerEnhancedTextbox._NumericPrecision
        End Get
        Set(ByVal value As Integer)
            Dim oldValue As Integer = Me.InnerEnhancedTextbox._NumericPrecision

            ' Precision sets the tick scale. With limits 0 to 5, precision 0 gives ticks 0 to 5
            ' and precision 2 gives ticks 0 to 500, so the range is rebuilt when the precision
            ' changes.
            Me.InnerEnhancedTextbox._NumericPrecision = value
            If oldValue <> value And _IsMinMaxDefined Then
                setMinMaxTrackBarLimits(Me._MinValue, Me._MaxValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gibt die Anzahl der Stellen an, wenn als InputDataType Binary ausgewählt ist
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("Number of digits. Only supported for InputType: Binary"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _BinaryDigits() As Integer
        Get
            Return Me.InnerEnhancedTextbox._BinaryDigits
        End Get
        Set(ByVal value As Integer)
            Me.InnerEnhancedTextbox._BinaryDigits = value
        End Set
    End Property

    ''' <summary>
    ''' Schriftfarbe bei Fehler
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Backcolor as indicator if an error occurs"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _BackColorError() As System.Drawing.Color
        Get
            Return Me.InnerEnhancedTextbox._BackColorError
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Affects only the inner textbox; the colour of the surrounding control is set by
            ' _TrackbarBackColorError.
            Me.InnerEnhancedTextbox._BackColorError = value
        End Set
    End Property

    ''' <summary>
    ''' Hintergrundfarbe im Normalzustand
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Normal backcolor"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _BackColorNoError() As System.Drawing.Color
        Get
            Return Me.InnerEnhancedTextbox._BackColorNoError
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.InnerEnhancedTextbox._BackColorNoError = value

        End Set
    End Property

    ''' <summary>
    ''' Anzahl Millisekunden (ms) TimeSpan für Nutzereingabe bis Hintergrundfarbe bei Fehler wieder bereinigt wird
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("TimeSpan for disabling error back color if an error occurs"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _TimeSpanWrongKeyError() As Integer
        Get
            Return Me.InnerEnhancedTextbox._TimeSpanWrongKeyError
        End Get
        Set(ByVal value As Integer)
            ' Passed to the textbox, which uses it to time how long its error colour stays after a
            ' wrong key.
            Me.InnerEnhancedTextbox._TimeSpanWrongKeyError = value
        End Set
    End Property


    ''' <summary>
    ''' Informationproperty ob ValueExceeded-Error vorliegt
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Info about value exceeded error occured"), CategoryAttribute("UserDefined Settings")> Public Overloads ReadOnly Property _ValueExceeded() As Boolean
        Get
            Return Me.InnerEnhancedTextbox._ValueExceeded
        End Get
    End Property

    ''' <summary>
    ''' Textwert. Randbedingungen beachten!
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("TextValue"), CategoryAttribute("UserDefined Settings")> Public Overloads Property _TextValue() As String
        Get
            ' Goes through the Text override, so assigning it also moves the slider.
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Textwert. Eingabetype Randbedingungen werden natürlich beachtet
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Property Text() As String
        Get
            Return Me.InnerEnhancedTextbox.Text
        End Get
        Set(ByVal Value As String)
            ' The textbox is written only when its text differs, so assigning the same value does
            ' not set the textbox text again.
            If (Me.InnerEnhancedTextbox.Text <> Value) Then
                Me.InnerEnhancedTextbox.Text = Value
            End If

            Try
                ' Converts the new text into a tick and moves the thumb only if the tick differs.
                ' With precision 1 and no inversion, "2.5" becomes tick 25. Text that CDbl cannot
                ' parse lands in the Catch and puts the thumb on Minimum.
                Dim iNewValue As Integer = getTBarValue(CDbl(Value))
                If iNewValue <> TrackbarValue Then
                    Me.TrackbarValue = iNewValue
                End If
            Catch exp As Exception
                Me.TrackbarValue = Me.InnerTrackBar.Minimum
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Validity-Prüfung manuell auf den Weg bringen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub checkValidity()
        ' Starts the textbox's own validity check on demand; the textbox then raises its error or
        ' valid-input events, which this control forwards.
        Me.InnerEnhancedTextbox.checkValidity()
    End Sub

#End Region

#Region "Enhanced Label"

    ''' <summary>
    ''' Titel vom Min-Label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(String), "Min"),
    DescriptionAttribute("Min Label Title"),
    CategoryAttribute("UserDefined Settings")> Property _MinLabelTitle() As String
        Get
            Return strMinTitle
        End Get
        Set(ByVal value As String)
            ' The label's width enters the MinimumSize calculation in doPerformLayout, so each
            ' title change re-runs the layout.
            strMinTitle = value
            ELabelMin.Text = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Titel vom Mid-Label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(String), "Mid"),
    DescriptionAttribute("Mid Label Title"),
    CategoryAttribute("UserDefined Settings")> Property _MidLabelTitle() As String
        Get
            Return strMidTitle
        End Get
        Set(ByVal value As String)
            strMidTitle = value
            ELabelMid.Text = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Titel vom Max-Label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(String), "Max"),
    DescriptionAttribute("Max Label Title"),
    CategoryAttribute("UserDefined Settings")> Property _MaxLabelTitle() As String
        Get
            Return strMaxTitle
        End Get
        Set(ByVal value As String)
            strMaxTitle = value
            ELabelMax.Text = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Textdarstellung im Label - Gilt für alle 3
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(EnhancedLabel.TextDrawModeEnum), "Left"),
    DescriptionAttribute("Text Draw Mode"),
    CategoryAttribute("UserDefined Settings")> Property _TextDrawMode() As EnhancedLabel.TextDrawModeEnum
        Get
            Return oTextDrawMode
        End Get
        Set(ByVal value As EnhancedLabel.TextDrawModeEnum)
            ' All three labels always share one mode. In Left/Right mode the layout uses measured
            ' text width as a height and font height as a width, that is, it sizes the labels as
            ' turned.
            oTextDrawMode = value
            ELabelMin._TextDrawMode = value
            ELabelMax._TextDrawMode = value
            ELabelMid._TextDrawMode = value

            doPerformLayout()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Invertiert den Trackbar, Labels bleiben
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False"),
    DescriptionAttribute("Invert slider"),
    CategoryAttribute("UserDefined Settings")>
    Public Property _InvertSlider() As Boolean
        Get
            Return Me.bInvertSlider
        End Get
        Set(ByVal value As Boolean)
            ' Rebuilding the range is enough to invert. The two-argument setMinMaxTrackBarLimits
            ' negates both limits and swaps which one becomes Minimum and which Maximum.
            Me.bInvertSlider = value
            setMinMaxTrackBarLimits(Me._MinValue, Me._MaxValue)
        End Set
    End Property

#Region "Autosize Stuff"

    ''' <summary>
    ''' Overriden für AutoSize Mode
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False"),
    DescriptionAttribute("AutoSize overriden to implement EnhancedLabel autosize behaviour - use _AutoSize in UserDefined Settings instead"),
    CategoryAttribute("Layout")> Public Overrides Property AutoSize() As Boolean
        Get
            ' The standard AutoSize always reports False and forces the base value to False.
            ' Sizing is handled by _AutoSize, which only adjusts the height in doPerformLayout.
            Return False
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = False
        End Set
    End Property

    ''' <summary>
    ''' Sets auto size
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False"),
    DescriptionAttribute("AutoSize Mode"),
    CategoryAttribute("UserDefined Settings")>
    Public Property _AutoSize() As Boolean
        Get
            Return Me.bAutoSize
        End Get
        Set(ByVal value As Boolean)
            ' With _AutoSize on, the next layout pass sets the control height to its computed
            ' minimum height.
            Me.bAutoSize = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Höhe des Users Control
    ''' </summary>
    ''' <remarks></remarks>
    Overloads ReadOnly Property Height() As Integer
        Get
            ' Runs the layout before reading the height, so in _AutoSize mode the value returned
            ' already matches the current MinimumSize.
            doPerformLayout()
            Return MyBase.Height
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Schriftfarbe bei Fehler
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Trackbar backcolor as indicator if an error occurs"), CategoryAttribute("UserDefined Settings")> Public Property _TrackbarBackColorError() As System.Drawing.Color
        Get
            Return Me.colTrackBarErrorBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Applied to this control's BackColor by getTBarValue and the valid-input handler
            ' whenever a value lies outside the slider range or cannot be converted.
            Me.colTrackBarErrorBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Hintergrundfarbe im Normalzustand
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DescriptionAttribute("Normal Trackbar backcolor"), CategoryAttribute("UserDefined Settings")> Public Property _TrackbarBackColorNoError() As System.Drawing.Color
        Get
            Return Me.colTrackBarNoErrorBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Applied by getTBarValue when a value converts and lies inside the slider range, and
            ' by the constructor as the starting colour.
            Me.colTrackBarNoErrorBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Anzeige von dem Textfeld ein- oder ausschalten
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "True"),
    DescriptionAttribute("Show EnhancedTextbox"),
    CategoryAttribute("UserDefined Settings")>
    Public Property _ShowEnhancedTextbox() As Boolean
        Get
            Return Me.bShowEnhancedTextbox
        End Get
        Set(ByVal value As Boolean)
            Me.bShowEnhancedTextbox = value
            ' Hiding the textbox also removes its height from the MinimumSize calculation in
            ' doPerformLayout.
            Me.InnerEnhancedTextbox.Visible = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Anzeige der Labels ein- oder ausschalten
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "True"),
    DescriptionAttribute("Show Labels"),
    CategoryAttribute("UserDefined Settings")>
    Public Property _ShowLabels() As Boolean
        Get
            Return Me.bShowLabels
        End Get
        Set(ByVal value As Boolean)
            Me.bShowLabels = value
            ' Hiding the labels leaves the label height contribution y at 0 in doPerformLayout.
            Me.ELabelMin.Visible = value
            Me.ELabelMax.Visible = value
            Me.ELabelMid.Visible = value
            doPerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Anzahl der Ticks zwischen Minimum und Maximum
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Integer), "1"),
    DescriptionAttribute("Trackbar tick frequency between min/max ticks. Set 0 to hide ticks."),
    CategoryAttribute("UserDefined Settings")>
    Public Property _DisplayedTickFrequency() As Integer
        Get
            Return Me.intDisplayedTickFrequency
        End Get
        Set(ByVal value As Integer)
            ' Any negative input becomes -1, which setTickFrequency treats as "no ticks". A value
            ' of 0 gives one interval spanning the whole range, so only the end ticks are drawn.
            If value < 0 Then value = -1
            Me.intDisplayedTickFrequency = value
            setTickFrequency()
        End Set
    End Property

    ''' <summary>
    ''' Nutzerfreundliches Überschreiten von Grenzen. Bsp: Grenze 500, Eingabe 10000 -> Der Slider ist auf jeden
    ''' Fall auf 500. Der Nutzer soll aber nicht so oft auf die 0 drücken, um da weiter zu machen. Das Eingabefeld
    ''' scrollt mit, setzt immer die führende Ziffer zurück und setzt weiterhin auf 0 zurück um neue Ziffer
    ''' setzen zu können
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "True"),
    DescriptionAttribute("Sets behaviour of Trackbar. If entered value exceeds limits of Trackbar and propertey set ""False"", value will be correctly to min/max value first. Otherwise values could be entered without correction."),
    CategoryAttribute("UserDefined Settings")>
    Property _TrackBarLimitBehavior() As Boolean
        Get
            Return Me.bTrackBarLimitBehavior
        End Get
        Set(ByVal value As Boolean)
            ' When True, the slider and text handlers skip their work while bLockValueChange is
            ' set. When False, the lock is ignored and each side re-synchronises the other even
            ' during an update.
            Me.bTrackBarLimitBehavior = value
        End Set
    End Property

    ''' <summary>
    ''' Mit Doppelklick auf Titel = Für Bereich Minimum = positiver Maximum
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "True"),
    DescriptionAttribute("Sets support of double click on trackbar labels."),
    CategoryAttribute("UserDefined Settings")>
    Property _UseTitleDoubleClick() As Boolean
        Get
            Return Me.bUseTitleDoubleClick
        End Get
        Set(ByVal value As Boolean)
            ' Checked by the three label double-click handlers before they move the thumb to
            ' Minimum, the middle or Maximum.
            Me.bUseTitleDoubleClick = value
        End Set
    End Property

    ''' <summary>
    ''' Bewegt sich zwischen Maximum und Minimum ohne wertverlust
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False"),
    DescriptionAttribute("Activate precision zoom for hight values."),
    CategoryAttribute("UserDefined Settings")>
    Overloads Property _PrecisionZoom() As Boolean
        Get
            Return Me.bPrecisionZoom
        End Get
        Set(ByVal value As Boolean)
            ' Turns on the mouse-down narrowing in MouseDownITBar, the timer start in
            ' InnerTrackBar_ValueChanged and the range restore in MouseUpITBar.
            Me.bPrecisionZoom = value
        End Set
    End Property

#End Region

#Region "Various"

    ''' <summary>
    ''' Gibt den nummerischen Wert des Trackbars zurück
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property TrackbarValue() As Integer
        Get
            ' Raw tick, that is value × 10^precision, negated when inverted. Assigning a tick
            ' outside Minimum..Maximum makes the WinForms TrackBar throw
            ' ArgumentOutOfRangeException, which is why the callers clamp first.
            Return Me.InnerTrackBar.Value
        End Get
        Set(ByVal value As Integer)
            Me.InnerTrackBar.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob das Feld nur als Anzeige genutzt wird
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Overloads Property [ReadOnly]() As Boolean
        Get
            Return Me.bReadonly
        End Get
        Set(ByVal value As Boolean)
            ' Disabling the trackbar stops slider input, and the label double-click handlers also
            ' return early while this is True.
            Me.bReadonly = value
            Me.InnerTrackBar.Enabled = Not value
            Me.InnerEnhancedTextbox.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Computes the control's minimum size from the labels, textbox, trackbar, margins and zoom
    ''' row, applies it (and the height in _AutoSize mode), then places the children through
    ''' doResize. Called by the Layout event and by every setter that changes something visible.
    ''' </summary>
    Private Sub doPerformLayout()

        If Not Me.bLock Then

            ' Set before any size is changed, because the Size and MinimumSize assignments below
            ' raise Layout, and that calls back into this method.
            Me.bLock = True

            Try

                Dim y As Integer = 0
                Dim x As Integer = 0


                If Me._ShowLabels Then

                    Me.ELabelMin._TextDrawMode = _TextDrawMode
                    Me.ELabelMax._TextDrawMode = _TextDrawMode
                    Me.ELabelMid._TextDrawMode = _TextDrawMode

                    ' Normal mode places the labels side by side: the height is the tallest font
                    ' and the width is the three text widths plus 30 px. Left/Right swaps the
                    ' roles, so the height is the widest text and the width is the three font
                    ' heights plus 30.
                    Select Case _TextDrawMode
                        Case EnhancedLabel.TextDrawModeEnum.Normal

                            y = Math.Max(Math.Max(ELabelMin.Font.Height, ELabelMax.Font.Height), ELabelMid.Font.Height)
                            x = TextRenderer.MeasureText(ELabelMin.Text, ELabelMin.Font).Width + TextRenderer.MeasureText(ELabelMax.Text, ELabelMax.Font).Width + TextRenderer.MeasureText(ELabelMid.Text, ELabelMid.Font).Width + 30


                        Case EnhancedLabel.TextDrawModeEnum.Left, EnhancedLabel.TextDrawModeEnum.Right
                            y = Math.Max(Math.Max(TextRenderer.MeasureText(ELabelMin.Text, ELabelMin.Font).Width, TextRenderer.MeasureText(ELabelMax.Text, ELabelMax.Font).Width), TextRenderer.MeasureText(ELabelMid.Text, ELabelMid.Font).Width)
                            x = ELabelMin.Font.Height + ELabelMax.Font.Height + ELabelMid.Font.Height + 30

                    End Select

                End If

                ' The textbox's minimum width wins when it is shown and wider than what the labels
                ' need.
                x = CInt(IIf(Me._ShowEnhancedTextbox, Math.Max(Me.InnerEnhancedTextbox.MinimumSize.Width, x), x))


                ' Height = textbox height + inner distance (if shown) + trackbar height + top and
                ' bottom margins + label height + zoom row height (if shown). For example 20 + 0 +
                ' 45 + 3 + 3 + 13 + 0 = 84.
                Me.MinimumSize = New Size(x, CInt(IIf(Me._ShowEnhancedTextbox, Me.InnerEnhancedTextbox.Height + Me.intInnerDistance, 0)) + Me.InnerTrackBar.Height + Me.Margin.Bottom + Me.Margin.Top + y + CInt(IIf(Me.bShowZoomButtons, Me.lbZoomFactor.Size.Height, 0)))

                If Me._AutoSize Then
                    ' Only the height follows the minimum; the width stays as set by the parent.
                    Me.Size = New Size(Me.Size.Width, Me.MinimumSize.Height)
                End If

                doResize()
                ' The trackbar is sent behind the labels, because doResize places the labels
                ' overlapping the trackbar's lower edge.
                InnerTrackBar.SendToBack()
            Catch ex As Exception

            End Try

            ' Reset after the Try block, so an exception during layout, which the empty Catch
            ' swallows, still leaves layout enabled for the next pass.
            Me.bLock = False
        End If

    End Sub

    ''' <summary>
    ''' Places the children for the current size. The textbox goes at the bottom, the trackbar at
    ''' the top, the labels under the trackbar, and the zoom row just above the textbox.
    ''' </summary>
    Private Sub doResize()
        Dim intLabelHeight As Integer = Math.Max(Math.Max(Me.ELabelMin.Height, Me.ELabelMax.Height), Me.ELabelMid.Height)
        Dim bHasBorder As Boolean = BorderStyle <> BorderStyle.None

        If bHasBorder Then
            ' With a border, the textbox is moved in by the left margin minus 1 and narrowed by
            ' both margins. Without a border it spans the full width.
            Me.InnerEnhancedTextbox.Location = New Point(Me.Margin.Left - 1, Me.Height - Me.InnerEnhancedTextbox.Height - Me.Margin.Bottom)
            Me.InnerEnhancedTextbox.Width = Me.Width - Me.Margin.Left - Me.Margin.Right
        Else
            Me.InnerEnhancedTextbox.Location = New Point(0, Me.Height - Me.InnerEnhancedTextbox.Height - Me.Margin.Bottom)
            Me.InnerEnhancedTextbox.Width = Me.Width
        End If

        ' The trackbar reaches past both edges: it starts 8 px left of the control and, being 15
        ' px wider, ends 7 px past the right edge.
        Me.InnerTrackBar.Location = New Point(-8, 0)
        Me.InnerTrackBar.Width = Me.Width + 15

        Select Case Me._TextDrawMode
            ' Normal mode: Min sits at the trackbar's left plus the correction, Max is
            ' right-aligned using its measured text width, and Mid is centred. For width 200 the
            ' trackbar spans -8 to 207, so a Max text 30 px wide goes to x = -8 + 215 - 30 - 8 =
            ' 169.
            Case EnhancedLabel.TextDrawModeEnum.Normal
                Me.ELabelMin.TextAlign = ContentAlignment.MiddleLeft
                Me.ELabelMax.TextAlign = ContentAlignment.MiddleCenter
                Me.ELabelMid.TextAlign = ContentAlignment.MiddleRight
                If bHasBorder Then
                    Me.ELabelMin.Location = New Point(Me.InnerTrackBar.Location.X + Me.intLableBorderCorrection + Me.Margin.Left, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMax.Location = New Point(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Width - Me.intLableBorderCorrection, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    ' Mid is placed at the trackbar's bottom edge without the 8 px upward
                    ' correction, and with a border it is shifted left by the right margin.
                    Me.ELabelMid.Location = New Point(CInt(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width / 2 - TextRenderer.MeasureText(Me.ELabelMid.Text, Me.ELabelMid.Font).Width / 2) - Me.Margin.Right, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height)
                Else
                    Me.ELabelMin.Location = New Point(Me.InnerTrackBar.Location.X + Me.intLableBorderCorrection, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMax.Location = New Point(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Width - Me.intLableBorderCorrection, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMid.Location = New Point(CInt(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width / 2 - TextRenderer.MeasureText(Me.ELabelMid.Text, Me.ELabelMid.Font).Width / 2), Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height)
                End If

            ' Left/Right mode uses measured text height as the horizontal extent of each label,
            ' matching the turned sizing in doPerformLayout.
            Case EnhancedLabel.TextDrawModeEnum.Left, EnhancedLabel.TextDrawModeEnum.Right
                Me.ELabelMin.TextAlign = ContentAlignment.MiddleRight
                Me.ELabelMax.TextAlign = ContentAlignment.MiddleRight
                Me.ELabelMid.TextAlign = ContentAlignment.MiddleRight

                If bHasBorder Then
                    Me.ELabelMin.Location = New Point(Me.InnerTrackBar.Location.X + 5 + Me.Margin.Left, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMax.Location = New Point(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Height - Me.intLableBorderCorrection, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMid.Location = New Point(CInt(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width / 2 - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Height / 2) - Me.Margin.Right, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)

                Else
                    Me.ELabelMin.Location = New Point(Me.InnerTrackBar.Location.X + 5, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMax.Location = New Point(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Height - Me.intLableBorderCorrection, Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                    Me.ELabelMid.Location = New Point(CInt(Me.InnerTrackBar.Location.X + Me.InnerTrackBar.Width / 2 - TextRenderer.MeasureText(Me.ELabelMax.Text, Me.ELabelMax.Font).Height / 2), Me.InnerTrackBar.Location.Y + Me.InnerTrackBar.Height - Me.intLableBorderCorrection)
                End If
        End Select

        If bShowZoomButtons Then
            ' The zoom label fills the width left between the two buttons, minus 4 px; the whole
            ' row sits 5 px above the textbox.
            Me.lbZoomFactor.Size = New System.Drawing.Size(Me.Size.Width - Me.btZoomMinus.Size.Width - Me.btZoomPlus.Size.Width - 4, Me.lbZoomFactor.Size.Height)
            Me.btZoomMinus.Location = New Point(Me.InnerTrackBar.Location.X + 10, Me.InnerEnhancedTextbox.Location.Y - 5 - Me.btZoomPlus.Size.Height)
            Me.lbZoomFactor.Location = New Point(Me.InnerTrackBar.Location.X + 10 + Me.btZoomMinus.Size.Width + 1, Me.InnerEnhancedTextbox.Location.Y - 5 - Me.lbZoomFactor.Size.Height)
            Me.btZoomPlus.Location = New Point(Me.InnerTrackBar.Location.X + 10 + Me.btZoomMinus.Size.Width + 1 + Me.lbZoomFactor.Size.Width + 1, Me.InnerEnhancedTextbox.Location.Y - 5 - Me.btZoomPlus.Size.Height)
        End If


    End Sub

    ''' <summary>
    ''' Setzt Minimum und Maximum des Trackbars
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setMinMaxTrackBarLimits()

        Dim dblCalcDataTypeMin As Double = Me.InnerEnhancedTextbox.calcMinLimit()
        Dim dblCalcDataTypeMax As Double = Me.InnerEnhancedTextbox.calcMaxLimit()
        Dim dblCalcTrackbarMin As Double
        Dim dblCalcTrackbarMax As Double

        dblCalcTrackbarMin = CDbl(IIf(dblCalcDataTypeMin < 0, intMinValueForTBarIfNotDefined, 0))
        dblCalcTrackbarMax = CDbl(IIf(dblCalcDataTypeMax > 0, intMaxValueForTBarIfNotDefined, 0))

        If Me._NumericPrecision > 0 Then
            dblCalcTrackbarMin = dblCalcTrackbarMin / (10 ^ Me._NumericPrecision)
            dblCalcTrackbarMax = dblCalcTrackbarMax / (10 ^ Me._NumericPrecision)
        End If


        ' Each limit is the narrower of type limit and fallback bound. Assigning through the
        ' properties lets their setters rebuild the trackbar range once the limits count as
        ' defined.
        Me._MaxValue = CDbl(IIf(dblCalcDataTypeMax > dblCalcTrackbarMax, dblCalcTrackbarMax, dblCalcDataTypeMax))
        Me._MinValue = CDbl(IIf(dblCalcDataTypeMin < dblCalcTrackbarMin, dblCalcTrackbarMin, dblCalcDataTypeMin))

    End Sub

    ''' <summary>
    ''' Setzt Minimum und Maximum des Trackbars
    ''' </summary>
    ''' <param name="decMinValue">Minimum</param>
    ''' <param name="decMaxValue">Maximum</param>
    ''' <remarks></remarks>
    Private Sub setMinMaxTrackBarLimits(ByVal decMinValue As Double, ByVal decMaxValue As Double)

        ' While negatives are not allowed, a negative limit is raised to 0 before conversion.
        If Me._AllowNegative = False And decMinValue < 0 Then decMinValue = 0
        If Me._AllowNegative = False And decMaxValue < 0 Then decMaxValue = 0

        If Not Me._IsMinMaxDefined Then
            ' Without defined limits the slider cannot be used; the textbox still accepts input.
            Me.InnerTrackBar.Enabled = False
        Else
            Me.InnerTrackBar.Enabled = True
        End If

        Try

            Dim intRangeVal As Integer = Integer.MinValue
            If Me._NumericPrecision > 0 Then
                ' CInt rounds to the nearest integer and throws OverflowException beyond the
                ' Integer range; the Catch then disables the slider instead of applying a bound.
                intRangeVal = CInt(decMinValue * (10 ^ Me._NumericPrecision))
            Else
                intRangeVal = CInt(decMinValue)
            End If

            intRangeVal = CInt(IIf(intRangeVal < Integer.MinValue, Integer.MinValue, intRangeVal))

            ' Negating the lower value limit makes it the largest tick, so it becomes Maximum; the
            ' upper limit below becomes Minimum for the same reason.
            If Me._InvertSlider Then
                intRangeVal = intRangeVal * -1
            End If

            If Not Me._InvertSlider Then
                Me.InnerTrackBar.Minimum = intRangeVal
            Else
                Me.InnerTrackBar.Maximum = intRangeVal
            End If

        Catch ex As Exception
            Me.InnerTrackBar.Enabled = False
        End Try

        Try
            Dim intRangeVal As Integer = Integer.MaxValue
            If Me._NumericPrecision > 0 Then
                intRangeVal = CInt(decMaxValue * (10 ^ Me._NumericPrecision))
            Else
                intRangeVal = CInt(decMaxValue)
            End If

            intRangeVal = CInt(IIf(intRangeVal > Integer.MaxValue, Integer.MaxValue, intRangeVal))

            If Me._InvertSlider Then
                intRangeVal = intRangeVal * -1
            End If


            If Not Me._InvertSlider Then
                Me.InnerTrackBar.Maximum = intRangeVal
            Else
                Me.InnerTrackBar.Minimum = intRangeVal
            End If

        Catch ex As Exception
            Me.InnerTrackBar.Enabled = False
        End Try

        Me.InnerTrackBar.SmallChange = 1
        ' LargeChange is about 1/25 of the tick range: 0..500 gives 20. For a range of 10 it
        ' rounds to 0 and is raised to SmallChange, which is 1.
        Me.InnerTrackBar.LargeChange = CInt((Me.InnerTrackBar.Maximum / 25.0) - Me.InnerTrackBar.Minimum / 25.0)
        If Me.InnerTrackBar.LargeChange < Me.InnerTrackBar.SmallChange Then Me.InnerTrackBar.LargeChange = Me.InnerTrackBar.SmallChange

        ' Tick spacing depends on the range just set, so it is recomputed last.
        setTickFrequency()

    End Sub

    Private Sub setTickFrequency()
        Try
            ' -1 is the "hidden" marker set by _DisplayedTickFrequency.
            If Me._DisplayedTickFrequency < 0 Then '-1 ausgeschaltet
                Me.InnerTrackBar.TickStyle = TickStyle.None

            Else
                Me.InnerTrackBar.TickStyle = TickStyle.BottomRight
                ' Spacing = ceiling(range / (n + 1)), so n ticks fall between the ends. With range
                ' 0..500 and n = 1: ceiling(250) = 250, giving ticks at 0, 250 and 500.
                Dim dblWert As Double = Math.Ceiling(Me.InnerTrackBar.Maximum / (Me._DisplayedTickFrequency + 1) - Me.InnerTrackBar.Minimum / (Me._DisplayedTickFrequency + 1))
                Me.InnerTrackBar.TickFrequency = CInt(dblWert)
            End If

        Catch ex As Exception
            Me.InnerTrackBar.TickStyle = TickStyle.None
        End Try
    End Sub

    ''' <summary>
    ''' Converts a tick back into a value: divide by 10^precision, negate when inverted, then clamp
    ''' to _MinValue.._MaxValue. With precision 2 and inversion, tick -150 becomes 1.5.
    ''' </summary>
    Private Function getETBoxValue(ByVal intValue As Integer) As Double
        Dim dblValue As Double = intValue
        Try
            If Me._NumericPrecision > 0 Then
                dblValue = dblValue / (10 ^ Me._NumericPrecision)
            End If

            If Me._InvertSlider Then
                dblValue = dblValue * -1
            End If
        Catch ex As Exception
            'Passiert halt teilweise seinen lauf
        End Try

        ' The clamp uses the stored value limits, not the current trackbar bounds, so a zoomed or
        ' shifted range can still only yield values inside the limits.
        If dblValue < Me._MinValue Then
            dblValue = Me._MinValue
        Else
            If dblValue > Me._MaxValue Then
                dblValue = Me._MaxValue
            End If
        End If


        Return dblValue
    End Function

    ''' <summary>
    ''' Converts a value into a tick and clamps it to the trackbar bounds, colouring this control's
    ''' background as a side effect. With precision 1 and range 0..50, value 7.3 gives 73, which is
    ''' clamped to 50 and shown with the error colour.
    ''' </summary>
    Private Function getTBarValue(ByVal dblValue As Double) As Integer
        Dim iCalcValue As Integer = 0
        Dim iOldValue As Integer = Me.TrackbarValue

        Try
            ' CInt rounds half to even, so 2.5 becomes 2. A value too large for Integer throws,
            ' and the Catch then keeps the current thumb tick and shows the error colour.
            iCalcValue = CInt(dblValue)
            If Me._NumericPrecision > 0 Then
                iCalcValue = CInt(dblValue * (10 ^ Me._NumericPrecision))
            End If
            If Me._InvertSlider Then
                iCalcValue = iCalcValue * -1
            End If
            Me.BackColor = Me._TrackbarBackColorNoError
        Catch ex As Exception
            Me.BackColor = Me._TrackbarBackColorError
            iCalcValue = iOldValue
        End Try

        ' Out-of-range ticks are pinned to the nearest bound and override the no-error colour set
        ' above.
        If iCalcValue < InnerTrackBar.Minimum Then
            Me.BackColor = Me._TrackbarBackColorError
            iCalcValue = InnerTrackBar.Minimum
        ElseIf iCalcValue > InnerTrackBar.Maximum Then
            Me.BackColor = Me._TrackbarBackColorError
            iCalcValue = InnerTrackBar.Maximum
        End If

        Return iCalcValue
    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' Wird ausgeführt beim Laden des Controls
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCreateControl()
        'Wenn die Min/Max nicht manuel gesetzt wurde, die Default, dann muss hier ein Min/Max aus
        'InputDataType generiert werden. Jetzt wurde einmal ein Repaint aller Controls hier ausgelöst.
        'Nur so war sicher zu stellen, dass die globalen StaticLayout-Variablen richtig gesetzt sind
        If Me._MinValue = Me._MaxValue Then
            ' Equal limits (both 0 from the constructor) mean nothing was set, so the limits are
            ' derived from the input type here.
            setMinMaxTrackBarLimits()
        End If
        ' Tick spacing is refreshed on creation even when the limits were set earlier, before the
        ' base method raises its own handling.
        setTickFrequency()
        MyBase.OnCreateControl()
    End Sub

    ''' <summary>
    ''' Control Resize
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CombineUserControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not bLock Then

        End If
    End Sub

    ''' <summary>
    ''' Wird ausgelöst wenn das Layout neu ausgeführt wurde
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CombineUserControl_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles Me.Layout
        ' Every Layout pass runs the size calculation, including passes triggered by
        ' doPerformLayout itself, which the bLock flag stops from nesting.
        doPerformLayout()
    End Sub

    ''' <summary>
    ''' EventValueExeedsLimits-Event nach Außen geben
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Private Sub EventValueExeedsLimitsIETBox(ByVal oTB As Object, ByVal bOnLeave As Boolean) Handles InnerEnhancedTextbox.EventValueExeedsLimits
        ' Forwarded with this control as sender; bOnLeave is passed through unchanged.
        RaiseEvent EventValueExeedsLimits(Me, bOnLeave)
    End Sub

    ''' <summary>
    ''' EventGeneralInputError-Event nach Außen geben
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Private Sub EventGeneralInputErrorIETBox(ByVal oTB As Object, ByVal oEnumInputError As EnhancedTextbox.enInputError) Handles InnerEnhancedTextbox.EventGeneralInputError
        ' Forwarded with this control as sender and the textbox's error kind unchanged.
        RaiseEvent EventGeneralInputError(Me, oEnumInputError)
    End Sub

    ''' <summary>
    ''' EventInputOKClearError-Event nach Außen geben
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Private Sub EventInputOKClearErrorIETBox(ByVal oTB As Object) Handles InnerEnhancedTextbox.EventInputOKClearError
        ' Forwarded with this control as sender.
        RaiseEvent EventInputOKClearError(Me)
    End Sub

    ''' <summary>
    ''' OnLeave
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Private Sub EventOnLeaveIETBox(ByVal oTB As Object) Handles InnerEnhancedTextbox.EventOnLeave
        ' Forwarded with this control as sender.
        RaiseEvent EventOnLeave(Me)
    End Sub

    ''' <summary>
    ''' Runs the textbox's validity check. The slider and label handlers call it after writing a
    ''' value into the text, so the textbox evaluates and reports that value.
    ''' </summary>
    Private Sub RaiseEventOnLeave()
        Me.InnerEnhancedTextbox.checkValidity()
    End Sub

    ''' <summary>
    ''' Wird ausgelöst wenn ein gültiger Wert eingegeben wurde, der von der definierten Beschriebung des InputTypes abweicht. Reiner Infoevent. Wird auch ausgelöst, wenn der Nutzer einen falschen Wert eingegeben hat,
    ''' der die definierte Size der Zahl übersteigt -- z.B. 1234 bei Zielformat Byte. Dann wird die Zahl intern auf bspw. 123 gekürzt. 
    ''' Muss als asynchroner Event abgefangen werden.
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Private Sub EventValidUserInputIETBox(ByVal oTB As Object, ByVal strChangedValue As String, ByVal bExceedDataDefinition As Boolean) Handles InnerEnhancedTextbox.EventValidUserInput

        ' A value that came from the slider (lock set, limit behaviour on) is only reported
        ' onward; the slider is not moved again, which breaks the loop between slider and text.
        If Me._TrackBarLimitBehavior And bLockValueChange Then
            RaiseEvent EventValidUserInput(Me, strChangedValue, bExceedDataDefinition)
            MyBase.OnValidating(New CancelEventArgs(False))
            Return
        End If
        ' Set so that the ValueChanged raised by the thumb move below does not write the text back
        ' into the textbox.
        Me.bLockValueChange = True

        'Trackbar 
        Dim intTBValue As Integer = getTBarValue(CDbl(CType(oTB, EnhancedTextbox)._StoredDecimalValue))

        ' Out-of-range ticks are pinned to the nearest bound and shown with the error colour;
        ' otherwise the thumb takes the tick directly.
        If intTBValue < Me.InnerTrackBar.Minimum Then
            Me.BackColor = Me._TrackbarBackColorError
            Me.TrackbarValue = Me.InnerTrackBar.Minimum
        ElseIf intTBValue > Me.InnerTrackBar.Maximum Then
            Me.BackColor = Me._TrackbarBackColorError
            Me.TrackbarValue = Me.InnerTrackBar.Maximum
        Else
            Me.TrackbarValue = intTBValue
        End If

        Me.bLockValueChange = False

        ' Subscribers receive the stored decimal value, not the string the textbox passed, so the
        ' argument matches _StoredValue.
        strChangedValue = Me.InnerEnhancedTextbox._StoredDecimalValue
        RaiseEvent EventValidUserInput(Me, strChangedValue, bExceedDataDefinition)

        ' Raises this control's Validating with Cancel False after each accepted input, so
        ' validation handlers also run for typed values.
        MyBase.OnValidating(New CancelEventArgs(False))

        Me.bLockValueChange = False

    End Sub

    Private Sub ValidatingIETBox(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles InnerEnhancedTextbox.Validating
        ' The same CancelEventArgs object is passed on, so a handler on this control that sets
        ' Cancel also cancels the inner textbox's validation.
        MyBase.OnValidating(e)
    End Sub

    Private Sub ValidatingIETBar(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles InnerTrackBar.Validating
        ' As for the textbox: Cancel set by handlers on this control applies to the inner
        ' trackbar.
        MyBase.OnValidating(e)
    End Sub

    Private Sub GotFocusIETBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerEnhancedTextbox.GotFocus
        ' Focus changes of either inner control are reported as focus changes of this control.
        MyBase.OnGotFocus(e)
    End Sub

    Private Sub GotFocusIETBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerTrackBar.GotFocus
        MyBase.OnGotFocus(e)
    End Sub

    Private Sub LostFocusIETBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerEnhancedTextbox.LostFocus
        ' Leaving either inner control is reported as this control losing focus.
        MyBase.OnLostFocus(e)
    End Sub

    Private Sub LostFocusIETBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerTrackBar.LostFocus
        MyBase.OnLostFocus(e)
    End Sub

    Private Sub MouseHoverIETBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerEnhancedTextbox.MouseHover
        ' Hover over the textbox reaches MouseHover subscribers through the base method, which the
        ' override below does not call.
        MyBase.OnMouseHover(e)
    End Sub

    Private Sub MouseHoverITBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles InnerTrackBar.MouseHover
        ' Hover over the trackbar is not forwarded.
        Return
    End Sub

    Private Sub KeyUpIETBox(sender As Object, e As KeyEventArgs) Handles InnerEnhancedTextbox.KeyUp
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' The base method is not called, so hovering over the control's own surface raises no
    ''' MouseHover; only the textbox path above reaches subscribers.
    ''' </summary>
    Protected Overrides Sub OnMouseHover(e As EventArgs)

    End Sub

    ''' <summary>
    ''' Draws a marker while a precision drag is active: a 5 px red line across the trackbar with an
    ''' arrow head at each end. The base method is not called, so Paint subscribers of this control
    ''' are not raised.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        If bMouseDown Then
            Dim iSpacing As Integer = 7
            ' Draws on the trackbar's own surface, not on this control's PaintEventArgs graphics,
            ' so the marker appears over the slider.
            Dim g As Graphics = Me.InnerTrackBar.CreateGraphics

            Dim pen As New Pen(Brushes.Red, 5)

            Dim blueListPoints As New List(Of Point)
            Dim redListPoints As New List(Of Point)

            Dim iMiddleY As Integer
            Dim iWidthBeginX As Integer
            Dim iWidthEndX As Integer

            ' With spacing 7 the line runs from x = 19 to width - 19 at height - 18. The arrow
            ' tips point outward to x = 9 and width - 9, each 10 px tall.
            iWidthBeginX = iSpacing * 2
            iMiddleY = InnerTrackBar.Height - iSpacing * 2 - 4
            iWidthEndX = InnerTrackBar.Width - iSpacing * 2


            blueListPoints.Add(New Point(iWidthBeginX - 5, iMiddleY))               ' Points(0)
            blueListPoints.Add(New Point(iWidthBeginX + 5, iMiddleY - 5))
            blueListPoints.Add(New Point(iWidthBeginX + 5, iMiddleY + 5))

            redListPoints.Add(New Point(iWidthEndX + 5, iMiddleY))                  ' Points(0)
            redListPoints.Add(New Point(iWidthEndX - 5, iMiddleY - 5))
            redListPoints.Add(New Point(iWidthEndX - 5, iMiddleY + 5))

            g.DrawLine(pen, iWidthBeginX + 5, iMiddleY, iWidthEndX - 5, iMiddleY)
            g.FillPolygon(Brushes.Red, blueListPoints.ToArray)
            g.FillPolygon(Brushes.Red, redListPoints.ToArray)
            pen.Dispose()
            g.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' User scroll: writes the value for the current tick into the text, runs the textbox check and
    ''' optionally Validating. The lock stops the text write from moving the thumb back.
    ''' </summary>
    Private Sub InnerTrackBar_Scroll(sender As Object, e As EventArgs) Handles InnerTrackBar.Scroll
        If Me._TrackBarLimitBehavior And bLockValueChange Then
            Return
        End If
        Me.bLockValueChange = True


        ' Goes through the Text override. The tick computed from this text normally equals the
        ' current one, so the thumb stays where the user put it.
        Me.Text = getETBoxValue(Me.TrackbarValue).ToString


        RaiseEventOnLeave()
        If ValidatingOnScroll Then MyBase.OnValidating(New CancelEventArgs())
        Me.bLockValueChange = False
    End Sub

    ''' <summary>
    ''' Zoom timer state. bTimerRun is True from the timer's creation until StopZoomTimer;
    ''' bTimerPlus or bTimerMinus gives the shift direction; bMouseDown holds between MouseDown and
    ''' MouseUp; oInnerTrackBarSynch is locked around each timer tick.
    ''' </summary>
    Private tTimer As System.Timers.Timer
    Private bTimerRun As Boolean = False
    Private bTimerPlus As Boolean = False
    Private bTimerMinus As Boolean = False
    Private bMouseDown As Boolean = False
    Private oInnerTrackBarSynch As New Object

    ''' <summary>
    ''' Every thumb change lands here, whether from the user, code or the timer steps. In precision
    ''' mode it also starts or stops the timer that shifts the range window, and it always writes
    ''' the matching value into the text unless locked.
    ''' </summary>
    Private Sub InnerTrackBar_ValueChanged(sender As Object, e As EventArgs) Handles InnerTrackBar.ValueChanged
        If Me._TrackBarLimitBehavior And bLockValueChange Then
            Return
        End If

        If bPrecisionZoom Then

            ' The timer starts only while the mouse is held and the thumb sits on an end of the
            ' narrowed window; the end reached decides the shift direction.
            If (DirectCast(sender, TrackBar).Value = DirectCast(sender, TrackBar).Maximum Or DirectCast(sender, TrackBar).Value = DirectCast(sender, TrackBar).Minimum) AndAlso bMouseDown Then

                If DirectCast(sender, TrackBar).Value = DirectCast(sender, TrackBar).Maximum Then
                    bTimerPlus = True : bTimerMinus = False
                ElseIf DirectCast(sender, TrackBar).Value = DirectCast(sender, TrackBar).Minimum Then
                    bTimerMinus = True : bTimerPlus = False
                End If


                If Not bTimerRun Then
                    ' System.Timers.Timer raises Elapsed on a thread-pool thread every 50 ms, so
                    ' OnTimedEvent marshals the range changes to the UI thread.
                    tTimer = New Timers.Timer With {.Interval = 50, .AutoReset = True}
                    bTimerRun = True

                    AddHandler tTimer.Elapsed, AddressOf OnTimedEvent
                    tTimer.Enabled = True
                    ' Start time used by ChangeStepSize to speed up the shift the longer the thumb
                    ' is held at an end.
                    dtStartTime = Now
                End If
            ElseIf bTimerRun Then
                ' Moving the thumb off the ends while the timer runs stops it right away.
                StopZoomTimer(tTimer)
            End If
        End If


        bLockValueChange = True

        ' Locking around the text write keeps the valid-input handler, triggered by the textbox,
        ' from moving the thumb again.
        Me.Text = getETBoxValue(Me.TrackbarValue).ToString

        bLockValueChange = False

    End Sub


    Private Sub LabelMin_DoubleClick(sender As Object, e As EventArgs) Handles ELabelMin.DoubleClick
        If Me.ReadOnly Then Return
        If Not Me._UseTitleDoubleClick Then Return

        ' Focus first, so the focus and validation events of this control belong to the change
        ' that follows.
        Me.Focus()
        ' Minimum is the lowest value normally, but the highest value when the slider is inverted,
        ' because ticks are negated then.
        Me.TrackbarValue = Me.InnerTrackBar.Minimum
        ' Called explicitly because the TrackBar raises ValueChanged only when the value actually
        ' changes; this way the text is updated even if the thumb was already there.
        InnerTrackBar_ValueChanged(Me.InnerTrackBar, New EventArgs)

        RaiseEventOnLeave()
    End Sub

    Private Sub LabelMid_DoubleClick(sender As Object, e As EventArgs) Handles ELabelMid.DoubleClick
        If Me.ReadOnly Then Return
        If Not Me._UseTitleDoubleClick Then Return

        Me.Focus()

        Dim dblValue As Double = 0
        Try
            ' Midpoint of the current bounds: 0 and 500 give 250; -5 and 0 give -2.5, which CInt
            ' rounds to -2. Any failure leaves the thumb where it was.
            dblValue = (Me.InnerTrackBar.Maximum + Me.InnerTrackBar.Minimum) / 2
            Me.TrackbarValue = CInt(dblValue)
        Catch ex As Exception

        End Try
        InnerTrackBar_ValueChanged(Me.InnerTrackBar, New EventArgs)

        RaiseEventOnLeave()
    End Sub

    Private Sub LabelMax_DoubleClick(sender As Object, e As EventArgs) Handles ELabelMax.DoubleClick
        If Me.ReadOnly Then Return
        If Not Me._UseTitleDoubleClick Then Return

        Me.Focus()
        ' Maximum is the highest value normally and the lowest value when inverted.
        Me.TrackbarValue = Me.InnerTrackBar.Maximum
        InnerTrackBar_ValueChanged(Me.InnerTrackBar, New EventArgs)

        RaiseEventOnLeave()
    End Sub

#End Region

#Region "Zoom"

    ''' <summary>
    ''' iZoomFactor is the width in ticks of the zoom window; iMaxClickToFullZoom is the log base,
    ''' so 4 clicks give full zoom; iZoomCLicks is the click count shown in lbZoomFactor.
    ''' </summary>
    Private iZoomFactor As Integer = 0                          'Reduzierter Verkleinerungswert des Maximum
    Private iZoomValue As Integer = 0                           'Auf Basis vom Trackbarvalue...
    Private iMaxClickToFullZoom As Integer = 4
    Private iZoomCLicks As Integer = 0

    ''' <summary>
    ''' Narrows the trackbar around the current thumb without changing _MinValue/_MaxValue, so the
    ''' full range can be restored from them later.
    ''' </summary>
    Private Sub ZoomFactorPlus_Click(sender As Object, e As EventArgs) Handles btZoomPlus.Click

        ' Full range in ticks: limits 0..10 with precision 2 give 1000.
        Dim dblMaximum As Double = Me._MaxValue * (10 ^ Me._NumericPrecision) - Me._MinValue * (10 ^ Me._NumericPrecision)
        ' The first click jumps to 2 because log base 4 of 1 is 0, which would leave the window at
        ' full width.
        If iZoomCLicks = 0 Then iZoomCLicks += 2 Else iZoomCLicks += 1
        Dim dblPercent As Double = Math.Log(iZoomCLicks, iMaxClickToFullZoom)       '70% = 0,7 + 1 = 1,7% -> 30% vom größten größer
        ' Window width = range × (1 - log4(clicks)) + trackbar width - 18. For range 1000, 2
        ' clicks and width 200: 1000 × 0.5 + 182 = 682.
        iZoomFactor = CInt(dblMaximum * (1 - dblPercent)) + Me.InnerTrackBar.Size.Width - 18

        ' Above 4 clicks the count is stepped back and the range is left as it is.
        If iMaxClickToFullZoom < iZoomCLicks Then
            iZoomFactor -= iZoomValue
            iZoomCLicks -= 1
        Else
            Dim iTrackBarValue As Integer = Me.TrackbarValue
            If Me._InvertSlider Then iTrackBarValue = iTrackBarValue * -1
            ' The thumb's relative position decides how the window is split. At tick 300 of 1000
            ' (0.3), width 682 gives 300 - 204.6 = 95.4 below and 300 + 477.4 = 777.4 above, then
            ' both are divided by 10^precision.
            Dim dblPercentTBValue As Double = iTrackBarValue / dblMaximum

            Dim iDblmin As Double = 0
            iDblmin = (iTrackBarValue - (iZoomFactor * dblPercentTBValue)) / (10 ^ Me._NumericPrecision)                  'Wenn das größte erreicht ist, maximal wieder auf 0 . Also der Zoom geht am Stück bis zur maximalen auflösung
            ' The lower bound is kept at or above the value minimum.
            If iDblmin < Me._MinValue Then iDblmin = Me._MinValue

            Dim iDblMax As Double = 0
            iDblMax = (iTrackBarValue + (iZoomFactor * (1 - dblPercentTBValue))) / (10 ^ Me._NumericPrecision)


            setMinMaxTrackBarLimits(iDblmin, iDblMax)
        End If

        lbZoomFactor.Text = iZoomCLicks


    End Sub

    ''' <summary>
    ''' Widens the zoom window by one step around the current thumb; dropping below zero clicks
    ''' resets the count without changing the range.
    ''' </summary>
    Private Sub ZoomFactorMinus_Click(sender As Object, e As EventArgs) Handles btZoomMinus.Click

        Dim dblMaximum As Double = Me._MaxValue * (10 ^ Me._NumericPrecision) - Me._MinValue * (10 ^ Me._NumericPrecision)
        iZoomCLicks -= 1
        If iZoomCLicks < 0 Then
            iZoomFactor = 0 : iZoomCLicks = 0
        Else
            Dim iTrackBarValue As Integer = Me.TrackbarValue
            If Me._InvertSlider Then iTrackBarValue = iTrackBarValue * -1

            Dim dblPercentTBValue As Double = iTrackBarValue / dblMaximum

            ' Window width = range - range / 4 × clicks + trackbar width - 18. For range 1000, 1
            ' click and width 200: 1000 - 250 + 182 = 932.
            iZoomFactor = CInt(dblMaximum) - CInt(dblMaximum / iMaxClickToFullZoom * iZoomCLicks) + Me.InnerTrackBar.Size.Width - 18

            Dim iDblmin As Double = 0
            iDblmin = (iTrackBarValue - (iZoomFactor * dblPercentTBValue)) / (10 ^ Me._NumericPrecision)            'Wenn das größte erreicht ist, maximal wieder auf 0 . Also der Zoom geht am Stück bis zur maximalen auflösung
            If iDblmin < Me._MinValue Then iDblmin = Me._MinValue

            Dim iDblMax As Double = 0
            iDblMax = (iTrackBarValue + (iZoomFactor * (1 - dblPercentTBValue))) / (10 ^ Me._NumericPrecision)

            setMinMaxTrackBarLimits(iDblmin, iDblMax)
        End If

        lbZoomFactor.Text = iZoomCLicks
    End Sub

    Private Sub ZoomFactor_DoublClick(sender As Object, e As EventArgs) Handles lbZoomFactor.DoubleClick
        ' Resets the zoom state and rebuilds the trackbar from the stored value limits.
        iZoomFactor = 0
        iZoomCLicks = 0
        setMinMaxTrackBarLimits(Me._MinValue, Me._MaxValue)

        lbZoomFactor.Text = iZoomCLicks
    End Sub

    Private dtStartTime As Date
    Private iStepSize As Integer = 0

    ''' <summary>
    ''' Runs on a thread-pool thread every 50 ms while the zoom timer is active.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)

        If bMouseDown Then
            ' The lock keeps ticks from overlapping, and Invoke blocks until the step has run on
            ' the UI thread, which owns the trackbar.
            SyncLock oInnerTrackBarSynch
                If bTimerPlus Then
                    If InnerTrackBar.InvokeRequired Then
                        Me.Invoke(New MethodInvoker(AddressOf setMinMaxStepUp))
                    Else
                        setMinMaxStepUp()
                    End If
                ElseIf bTimerMinus Then
                    If InnerTrackBar.InvokeRequired Then
                        Me.Invoke(New MethodInvoker(AddressOf setMaxStepDown))
                    Else
                        setMaxStepDown()
                    End If
                End If
            End SyncLock
        Else
            ' Mouse released between ticks: the UI thread stops the timer and the run flag is
            ' cleared, so the next press at an end starts a new timer.
            Dim oTimer As Timers.Timer = TryCast(source, Timers.Timer)
            Me.BeginInvoke(New MethodInvoker(Sub() StopZoomTimer(oTimer)))
        End If

    End Sub

    Private Sub StopZoomTimer(ByVal oTimer As Timers.Timer)
        ' Only the timer currently held in tTimer is stopped. A queued stop for a timer that was
        ' already replaced or cleared does nothing.
        If oTimer Is Nothing OrElse tTimer IsNot oTimer Then Return
        tTimer.Enabled = False
        bTimerRun = False
        ' The handler is removed and the reference cleared, so the next time the thumb reaches an
        ' end a fresh timer is created.
        RemoveHandler tTimer.Elapsed, AddressOf OnTimedEvent
        tTimer.Dispose()
        tTimer = Nothing
    End Sub


    ''' <summary>
    ''' The step grows with the hold time measured from dtStartTime: 10 ticks in the first second,
    ''' then 100 up to 3 s, after which the last size is kept.
    ''' </summary>
    Private Sub ChangeStepSize()
        If (Now - dtStartTime).TotalMilliseconds < 1000 Then
            iStepSize = 10
        ElseIf (Now - dtStartTime).TotalMilliseconds < 200 Then
            iStepSize = 50
        ElseIf (Now - dtStartTime).TotalMilliseconds < 3000 Then
            iStepSize = 100
        End If
    End Sub

    ''' <summary>
    ''' Synchronized locks this instance for the whole call, on top of the tick lock in
    ''' OnTimedEvent.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Sub setMinMaxStepUp()
        InnerTrackBar.SuspendLayout()
        ChangeStepSize()
        ' Highest allowed tick: the upper value limit, or the negated lower limit when inverted,
        ' scaled by 10^precision.
        Dim iMaxTick As Integer = CInt(CDbl(IIf(Me._InvertSlider, -Me._MinValue, Me._MaxValue)) * (10 ^ Me._NumericPrecision))
        ' Shifts the whole window up by one step with the thumb pinned to Maximum. Maximum is
        ' raised first so the new Value and the raised Minimum stay within bounds. Window 275..325
        ' with step 10 becomes 285..335.
        If InnerTrackBar.Maximum + iStepSize < iMaxTick Then
            InnerTrackBar.Maximum = InnerTrackBar.Maximum + iStepSize
            ' Changing Value raises ValueChanged, which writes the new value into the text.
            InnerTrackBar.Value = InnerTrackBar.Maximum
            InnerTrackBar.Minimum = InnerTrackBar.Minimum + iStepSize
        Else
            ' Near the end the shift is cut to the remaining distance, so Maximum lands
            ' exactly on the highest tick of the limits and the window width stays the same.
            Dim iDeltaToMax As Integer = iMaxTick - InnerTrackBar.Maximum
            InnerTrackBar.Maximum = iMaxTick
            InnerTrackBar.Value = InnerTrackBar.Maximum
            InnerTrackBar.Minimum = InnerTrackBar.Minimum + iDeltaToMax
        End If
        InnerTrackBar.ResumeLayout()
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Sub setMaxStepDown()
        InnerTrackBar.SuspendLayout()
        ChangeStepSize()
        ' Mirror of setMinMaxStepUp: Minimum is lowered first so it never lies below the
        ' current Maximum's partner. The window keeps its width, and the last step stops
        ' exactly on the lowest tick of the limits.
        Dim iMinTick As Integer = CInt(CDbl(IIf(Me._InvertSlider, -Me._MaxValue, Me._MinValue)) * (10 ^ Me._NumericPrecision))
        ' Window 25..75 with step 10 becomes 15..65. At 5..55 the remaining delta is 5, so it ends
        ' at 0..50 with the thumb on 0.
        If InnerTrackBar.Minimum - iStepSize > iMinTick Then
            InnerTrackBar.Minimum = InnerTrackBar.Minimum - iStepSize
            InnerTrackBar.Value = InnerTrackBar.Minimum
            InnerTrackBar.Maximum = InnerTrackBar.Maximum - iStepSize
        Else
            Dim iDeltaToMin As Integer = InnerTrackBar.Minimum - iMinTick
            InnerTrackBar.Minimum = iMinTick
            InnerTrackBar.Value = InnerTrackBar.Minimum
            InnerTrackBar.Maximum = InnerTrackBar.Maximum - iDeltaToMin
        End If
        InnerTrackBar.ResumeLayout()
    End Sub

    ''' <summary>
    ''' In precision mode, pressing the mouse replaces the range with 50 ticks centred on the thumb,
    ''' so the full slider width covers only ±25 ticks. Tick 300 gives a window of 275..325.
    ''' </summary>
    Private Sub MouseDownITBar(sender As Object, e As MouseEventArgs) Handles InnerTrackBar.MouseDown
        If bPrecisionZoom Then
            bMouseDown = True

            Dim oTrackBar As TrackBar = DirectCast(sender, TrackBar)
            ' SmallChange and LargeChange 0 keep key and page input from moving the thumb during
            ' the drag.
            oTrackBar.LargeChange = 0
            oTrackBar.SmallChange = 0
            oTrackBar.Minimum = CInt(oTrackBar.Value - 25.0)
            oTrackBar.Maximum = CInt(oTrackBar.Value + 25.0)

            Dim p As Point = oTrackBar.PointToScreen(New Point(0, 0))
            ' The cursor is moved horizontally to the middle of the trackbar, where the thumb now
            ' sits, so the drag continues on the thumb.
            Dim xBeginX As Integer = CInt(p.X + oTrackBar.Width / 2)                                                            'Hier seitlich X berechnen

            Me.Cursor = New Cursor(Cursor.Current.Handle)
            Cursor.Position = New Point(xBeginX, Cursor.Position.Y)

        End If
    End Sub

    Private Sub MouseUpITBar(sender As Object, e As MouseEventArgs) Handles InnerTrackBar.MouseUp
        If bPrecisionZoom Then
            ' Clearing the flag makes the next timer tick stop the timer, and ValueChanged no
            ' longer starts a new one.
            bMouseDown = False
            Dim oTrackBar As TrackBar = DirectCast(sender, TrackBar)
            ' Puts the range and step sizes back to the value limits when the mouse is released.
            setMinMaxTrackBarLimits(Me._MinValue, Me._MaxValue)

        End If
    End Sub

#End Region


End Class
