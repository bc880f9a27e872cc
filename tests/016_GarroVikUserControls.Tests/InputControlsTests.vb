Imports GarroVik.UserControls

' The forms share one WinForms driver: the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Enhanced text box and enhanced trackbar: typed input checked against the number type, values
''' committed against min/max, and the trackbar kept in step with the text.
''' </summary>
Public Class InputControlsTests

    ''' <summary>
    ''' Types like the keyboard does: each key goes through the control's key check and lands in the
    ''' text only when the control does not swallow it.
    ''' </summary>
    Private Class KeyboardTextbox
        Inherits EnhancedTextbox

        Public Sub Type(ByVal sKeys As String)
            For Each c As Char In sKeys
                Dim e As New KeyPressEventArgs(c)
                OnKeyPress(e)
                If Not e.Handled Then
                    ' Replaces the selection the way the native box does, without the Text setter.
                    SelectedText = c.ToString()
                End If
            Next
        End Sub
    End Class

    Private Function NewDecimalBox() As KeyboardTextbox
        Dim tb As New KeyboardTextbox()
        tb._InputDataType = EnhancedTextbox.enInputDataType.SHORT
        tb._DisplayNumberType = EnhancedTextbox.enNumberType.DECIMAL
        tb._MinValue = 0
        tb._MaxValue = 500
        tb._NumericPrecision = 0
        tb._UseNumberFormatGroupSeparator = False
        tb.Text = "0"
        tb.SelectAll()
        Return tb
    End Function

    <Fact>
    Public Sub TextboxTakesDigitsAndSwallowsLetters()
        Dim tb As KeyboardTextbox = NewDecimalBox()
        Dim lstValid As New List(Of String)
        AddHandler tb.EventValidUserInput, Sub(o, s, b) lstValid.Add(s)

        tb.Type("12x3 ")

        Assert.Equal("123", tb.Text)
        Assert.Contains("123", lstValid)
    End Sub

    <Fact>
    Public Sub TextboxCommitRejectsValueAboveMaximum()
        Dim tb As KeyboardTextbox = NewDecimalBox()
        tb.Type("250")
        tb.checkValidity()
        Assert.Equal("250", tb.Text)
        Assert.False(tb._ValueExceeded)

        Dim iExceeded As Integer = 0
        AddHandler tb.EventValueExeedsLimits, Sub(o, bOnLeave) iExceeded += 1
        tb.SelectAll()
        tb.Type("700")
        tb.checkValidity()

        ' The value is flagged, the error colour shows and the host is told.
        Assert.True(tb._ValueExceeded)
        Assert.Equal(1, iExceeded)
        Assert.Equal(tb._BackColorError, tb.BackColor)
    End Sub

    <Fact>
    Public Sub CoreParameterTypesAreCheckedLikeTheirPlainTypes()
        ' A current shown in amperes (enmStromInt) takes decimals; a whole unsigned field (enmArray)
        ' keeps a limit above the Int32 range.
        Dim tbCurrent As KeyboardTextbox = NewDecimalBox()
        tbCurrent._InputDataType = EnhancedTextbox.enInputDataType.enmStromInt
        tbCurrent._NumericPrecision = 3
        tbCurrent.Type("17" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "5")
        Assert.Equal(17.5, CDbl(tbCurrent.Text))

        Dim tbField As KeyboardTextbox = NewDecimalBox()
        tbField._InputDataType = EnhancedTextbox.enInputDataType.enmArray
        tbField._MaxValue = 3000000000.0
        Assert.Equal(3000000000.0, tbField._MaxValue)
    End Sub

    <Fact>
    Public Sub TextboxShowsHexOfDecimalValue()
        Dim tb As New EnhancedTextbox()
        tb._InputDataType = EnhancedTextbox.enInputDataType.BYTE
        tb._DisplayNumberType = EnhancedTextbox.enNumberType.HEXADECIMAL
        tb.Text = "255"
        Assert.Equal("FF", tb.Text)
    End Sub

    <Fact>
    Public Sub TextboxKeepsStoredValueWhenHexTextIsOutOfRange()
        Dim tb As New EnhancedTextbox()
        tb._InputDataType = EnhancedTextbox.enInputDataType.BYTE
        tb._DisplayNumberType = EnhancedTextbox.enNumberType.HEXADECIMAL
        tb.Text = "255"
        tb.Text = "300"
        Assert.Equal("FF", tb.Text)
        Assert.Equal("255", tb._StoredDecimalValue)
    End Sub

    <Fact>
    Public Sub TextboxGroupsBinaryDigitsByDivider()
        Dim tb As New EnhancedTextbox()
        tb._BinaryDigits = 16
        tb._BinarySpaceCharDividerPosition = 4
        tb._DisplayNumberType = EnhancedTextbox.enNumberType.BINARY
        tb.Text = "43760"
        Assert.Equal("1010 1010 1111 0000", tb.Text)
    End Sub

    <Fact>
    Public Sub TextboxSwallowsMinusWhenNegativesAreOff()
        Dim tb As KeyboardTextbox = NewDecimalBox()
        tb._InputDataType = EnhancedTextbox.enInputDataType.DECIMAL
        tb._AllowNegative = False
        tb._NumericPrecision = 2
        tb.Type("1" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "5")
        tb.Select(0, 0)
        tb.Type("-")
        Assert.False(tb.Text.StartsWith("-"))
    End Sub

    <Fact>
    Public Sub TrackbarFollowsTextAndTextFollowsTrackbar()
        Using f As New Form()
            Dim etb As New EnhancedTrackbar()
            f.Controls.Add(etb)
            etb._InputDataType = EnhancedTextbox.enInputDataType.SHORT
            etb._DisplayNumberType = EnhancedTextbox.enNumberType.DECIMAL
            etb._MinValue = 0
            etb._MaxValue = 100
            etb._NumericPrecision = 0

            etb.Text = "40"
            Assert.Equal(40, etb.TrackbarValue)
            Assert.Equal(40, etb.InnerTrackbarExport.Value)

            etb.TrackbarValue = 75
            Assert.Equal("75", etb.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Raises the slider's own mouse event, as a press or release of the left button does.
    ''' </summary>
    Private Shared Sub RaiseMouse(ByVal c As Control, ByVal sMethod As String)
        Dim m As Reflection.MethodInfo = GetType(Control).GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        m.Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    <Fact>
    Public Sub TrackbarPrecisionZoomReleaseRestoresScaledRange()
        Using f As New Form()
            Dim etb As New EnhancedTrackbar() With {._PrecisionZoom = True}
            f.Controls.Add(etb)
            etb._InputDataType = EnhancedTextbox.enInputDataType.DECIMAL
            etb._DisplayNumberType = EnhancedTextbox.enNumberType.DECIMAL
            etb._NumericPrecision = 2
            etb._MinValue = 0
            etb._MaxValue = 10
            etb.Text = "4"
            Dim tb As TrackBar = etb.InnerTrackbarExport

            ' The press narrows the range around the handle; the release puts back 0..10 in
            ' hundredths, with the handle where it was and page steps working again.
            RaiseMouse(tb, "OnMouseDown")
            RaiseMouse(tb, "OnMouseUp")
            Assert.Equal(0, tb.Minimum)
            Assert.Equal(1000, tb.Maximum)
            Assert.Equal(400, tb.Value)
            Assert.Equal(40, tb.LargeChange)
        End Using
    End Sub

End Class
