' Binds one parameter value to a set of Windows Forms controls and keeps them in step. These are a
' text field holding the parameter's own value, an optional combo box of named values, an optional
' group textbox whose decimal number packs this parameter together with others, and an optional
' checkbox for one bit of that group. Each change handler works out the new value, writes it into
' the other controls and, when a dependent function and parameter object are set, calls that
' function. Before each programmatic write, the handler that the write would fire is removed and
' then re-added, mostly in a Finally block, so updates do not bounce between controls.
' bShowComboBox and bShowGroupElement choose the path, so they, aShowComboBox and
' ShowValueCheckBox need to be set before TextFieldControl, whose setter reads them and performs
' the first synchronisation.
Imports System.Windows.Forms
Imports Garrovik.UserControls

Namespace ObjectData
    Public Class LogicDriveParameter
        Inherits clsLogicDriveAFParameter

        Private oTextFieldControl As EnhancedTextbox
        Private oComboBox As ComboBox
        Private oValueCheckBox As sCheckBoxElement
        Private oChosenCheckBox As CheckBox
        Public sConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue
        ''' <summary>
        ''' Invoked with ID and oParameterObject after a combo box pick or after a combo-linked text
        ''' change; skipped while either it or oParameterObject is Nothing.
        ''' </summary>
        Public sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction
        ''' <summary>
        ''' Group textbox holding the packed value as decimal text; assigning it through tfGroup
        ''' hooks its Validated event.
        ''' </summary>
        Private otfGroup As EnhancedTextbox
        ''' <summary>
        ''' Width of this parameter's field inside the group value, counted in hex digits: CalcGroup
        ''' clears that many nibbles and the extraction in ChangeText takes that many characters,
        ''' using the enum's numeric value.
        ''' </summary>
        Private _DataSize As Garrovik.ObjectData.EnumDataSize
        Public Property DataSize() As EnumDataSize
            Get
                Return _DataSize
            End Get
            Set(ByVal value As EnumDataSize)
                _DataSize = value
            End Set
        End Property

        Private _Eligibility As Garrovik.ObjectData.EnumUserRights
        Public Property Eligibility() As EnumUserRights
            Get
                Return _Eligibility
            End Get
            Set(ByVal value As EnumUserRights)
                _Eligibility = value
            End Set
        End Property

        Private _iHardwareID As Integer
        Public Property iHardwareID() As Integer
            Get
                Return _iHardwareID
            End Get
            Set(ByVal value As Integer)
                _iHardwareID = value
            End Set
        End Property


        Public Property TextFieldControl() As EnhancedTextbox
            Get
                Return oTextFieldControl
            End Get
            Set(ByVal value As EnhancedTextbox)
                oTextFieldControl = value

                ' Every valid input on the text field is copied into ParameterValue; the sync code
                ' below never detaches this handler, unlike the TextChanged and group handlers.
                AddHandler oTextFieldControl.EventValidUserInput, Sub(oTB, sNewValue, bExceededDataDefinition) ParameterValue = sNewValue

                '#Region "ComboBox"
                'Textfield gets Changed
                'manually change combobox and textfield if needed
                If bShowComboBox Then
                    AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox 'manually changes combobox
                    ' Runs once now so the combo box shows the entry matching whatever text the
                    ' field already holds.
                    ChangeTextComboBox(Me, Nothing) 'manuallychanges combobox
                End If
                '#End Region

                '#Region "Groupelement"
                'textfield gets changed
                'manually change ccheckboxes and groups 
                If bShowGroupElement And Not bShowComboBox Then
                    ' Single-bit mode: the group textbox drives the text field, and calling
                    ' ChangeText now sets the checkbox and the field to 1 or 0 from the current
                    ' group value.
                    AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
                    ChangeText(Me, ShowValueCheckBox.tfGroup.Text, False)
                End If
                '#End Region

            End Set
        End Property

        Private _TextControl As Label
        Public Property TextControl() As Label
            Get
                Return _TextControl
            End Get
            Set(ByVal value As Label)
                _TextControl = value
            End Set
        End Property
        Private _UnitControl As Label
        Public Property UnitControl() As Label
            Get
                Return _UnitControl
            End Get
            Set(ByVal value As Label)
                _UnitControl = value
            End Set
        End Property
        Private _BorderControl As Label
        Public Property BorderControl() As Label
            Get
                Return _BorderControl
            End Get
            Set(ByVal value As Label)
                _BorderControl = value
            End Set
        End Property

        Private _Verify As EnumVerify
        Public Property Verify() As EnumVerify
            Get
                Return _Verify
            End Get
            Set(ByVal value As EnumVerify)
                _Verify = value
            End Set
        End Property
        Private _enParameterTyp As EnumParameterType
        Public Property enParameterTyp() As EnumParameterType
            Get
                Return _enParameterTyp
            End Get
            Set(ByVal value As EnumParameterType)
                _enParameterTyp = value
            End Set
        End Property
        Private _enumWriteProdection As EnumWriteProtection
        Public Property enumWriteProdection() As EnumWriteProtection
            Get
                Return _enumWriteProdection
            End Get
            Set(ByVal value As EnumWriteProtection)
                _enumWriteProdection = value
            End Set
        End Property

        Public Property ComboBox() As ComboBox
            Get
                Return oComboBox
            End Get
            Set(ByVal value As ComboBox)
                oComboBox = value
                ' Attached here only when bShowGroupElement is already True, but
                ' ChangeTextComboBox, ChangeText and GroupChangeTextComboGroup remove and re-add
                ' changeIndex in their Finally blocks whatever the flag, so it ends up attached
                ' once any of them has run.
                If bShowGroupElement Then
                    AddHandler oComboBox.SelectedIndexChanged, AddressOf changeIndex
                End If
            End Set
        End Property
        ''' <summary>
        ''' Entries are searched in array order by iValue; the last one flagged bTextfieldNeeded
        ''' becomes the fallback selection when no entry matches.
        ''' </summary>
        Private _aShowComboBox As sComboBoxElement()
        Public Property aShowComboBox() As sComboBoxElement()
            Get
                Return _aShowComboBox
            End Get
            Set(value As sComboBoxElement())
                _aShowComboBox = value
            End Set
        End Property

        Private _bShowComboBox As Boolean
        Public Property bShowComboBox() As Boolean
            Get
                Return _bShowComboBox
            End Get
            Set(value As Boolean)
                _bShowComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' Handles a combo box pick: writes the picked entry's iValue into the text field as
        ''' decimal text, runs the dependent function and, when the group textbox is used alongside
        ''' the combo box, merges the value into the group through CalcGroup.
        ''' </summary>
        Private Sub changeIndex(sender As Object, evt As EventArgs)
            ' The text-field handler detached here is the same one TextFieldControl and the
            ' Finally blocks attach for the current mode, so the write below does not re-enter
            ' ChangeTextComboBox or ChangeText.
            If bShowComboBox Then
                RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
            Else
                RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
            End If

            oTextFieldControl.Text = DirectCast(oComboBox.SelectedItem, sComboBoxElement).iValue

            If Not sDependentFunction Is Nothing Then
                If Not oParameterObject Is Nothing Then
                    sDependentFunction(ID, oParameterObject)
                End If
            End If

            If bShowComboBox AndAlso bShowGroupElement Then
                CalcGroup(DirectCast(oComboBox.SelectedItem, sComboBoxElement).iValue)
            End If

            If bShowComboBox Then
                AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
            Else
                AddHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
            End If
        End Sub

        ''' <summary>
        ''' 'Textfield gets Changed'manually change combobox or other if indexed changed
        ''' </summary>
        Private Sub ChangeTextComboBox(oTB As Object, e As EventArgs)
            ' A default element (Nothing text, value 0, not flagged); it is what gets selected
            ' when nothing matches and no entry is flagged bTextfieldNeeded.
            Dim oNewIndex As New sComboBoxElement
            Try
                ' Detached so selecting an item below does not run changeIndex and write the value
                ' straight back into the text field; the Finally block re-attaches it even after
                ' the early Return or an exception.
                RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                'Search for matching index
                For Each cbElement In aShowComboBox
                    ' With empty text every element is skipped, so the default element is selected
                    ' and the length check further down skips CalcGroup.
                    If Not oTextFieldControl.Text.Equals("") Then
                        If Not ComboBox Is Nothing Then
                            If cbElement.bTextfieldNeeded Then
                                oNewIndex = cbElement
                            End If
                            ' CInt throws on non-numeric text; the exception leaves the method
                            ' only after the Finally block has re-attached changeIndex.
                            If cbElement.iValue = CInt(oTextFieldControl.Text) Then
                                ComboBox.SelectedItem = cbElement

                                If Not sDependentFunction Is Nothing Then
                                    If Not oParameterObject Is Nothing Then
                                        sDependentFunction(ID, oParameterObject)
                                    End If
                                End If

                                If bShowGroupElement AndAlso bShowComboBox Then
                                    CalcGroup(DirectCast(cbElement, sComboBoxElement).iValue)
                                End If
                                Return
                            End If
                        End If
                    End If
                Next

                'else set to new value from textfield
                ComboBox.SelectedItem = oNewIndex

                ' Reached only when nothing matched. With entries Off=0, On=1 and a flagged Other,
                ' text 5 selects Other and, in group mode, CalcGroup(5) still writes 5 into the
                ' group field.
                If Not sDependentFunction Is Nothing Then
                    If Not oParameterObject Is Nothing Then
                        sDependentFunction(ID, oParameterObject)
                    End If
                End If

                If bShowGroupElement AndAlso bShowComboBox Then
                    ' Guards CInt against empty text.
                    If TextFieldControl.Text.Length < 1 Then Return
                    CalcGroup(CInt(TextFieldControl.Text))
                End If

            Finally
                AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
            End Try
        End Sub

        ''' <summary>
        ''' Writes iValue into this parameter's field of the group value by clearing the field's
        ''' nibbles with a mask and ORing in iValue shifted left by iBitSignificance. Example:
        ''' iBitSignificance 8 and DataSize 2 give mask 0x0FFF00FF, so group 0x12345678 becomes
        ''' 0x02340078 Or 0x5A00 = 0x02345A78 for iValue 0x5A.
        ''' </summary>
        Private Sub CalcGroup(iValue As Integer)
            ' Detached so writing tfGroup.Text below does not feed the new group value back into
            ' ChangeText.
            RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText
            Dim iNewGroupValue As Integer
            Dim uiNegativBit As UInt32 = 0 'Maskiert alle Werte, die pasivieret werden sollen
            ' Builds the mask one nibble at a time from nibble 6 down to 0: each pass shifts left
            ' four bits and adds 0xF unless that nibble lies inside the field, so the mask spans
            ' 28 bits and the top four bits of the old group value are always dropped.
            For iLoop As Integer = 6 To 0 Step -1
                uiNegativBit <<= 4
                ' Because / is floating division, the field is taken to start at nibble
                ' iBitSignificance/4 and span DataSize nibbles.
                If iLoop >= iBitSignificance / 4 AndAlso
                   iLoop <= (iBitSignificance / 4) + (DataSize - 1) Then
                    Continue For
                End If
                uiNegativBit += 15
            Next

            ' CUInt parses the group text; iValue is ORed in as given, so a value wider than
            ' DataSize nibbles also sets bits above the field.
            iNewGroupValue = CInt(CUInt(tfGroup.Text) And uiNegativBit) Or (iValue << iBitSignificance)

            ' Implicit conversion stores the result as decimal text, the form the other handlers
            ' parse back with CInt.
            tfGroup.Text = iNewGroupValue
            AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText
        End Sub
        ''' <summary>
        ''' Runs when the group textbox is validated (hooked in the tfGroup setter) and pushes the
        ''' group value out to this parameter's controls. In group-without-combo mode that is the
        ''' single-bit checkbox; otherwise it is the combo box and text field.
        ''' </summary>
        Private Sub GroupChangeTextComboGroup(oTB As Object, bExceededDataDefinition As EventArgs)
            Dim sNewValue As String = tfGroup.Text

            ' 1 bit data
            If bShowGroupElement AndAlso Not bShowComboBox Then
                ' Length used as a condition: any non-empty text counts as True.
                If tfGroup.Text.Length Then
                    Dim i As Integer = CInt(sNewValue)
                    Try
                        ' ChangeChecked is detached so setting Checked does not rewrite the group
                        ' value that is being read.
                        RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                        ' Tests bit iBit: group 10 (binary 1010) with iBit 1 gives 10 And 2 = 2,
                        ' which is non-zero, so the box is checked.
                        If i And CInt(Math.Pow(2, ShowValueCheckBox.iBit)) Then
                            ShowValueCheckBox.cbValueCheckBox.Checked = True
                        Else
                            ShowValueCheckBox.cbValueCheckBox.Checked = False
                        End If
                    Finally
                        AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                    End Try
                End If
                ' bits multiple
            Else
                If sNewValue.Length Then
                    Dim sHexValue As String = Hex(CInt(sNewValue))

                    ' As in ChangeText, the hex text is left-padded with zeros so a field lying
                    ' above the highest non-zero digit reads as 0.
                    Do Until sHexValue.Length >= CInt(iBitSignificance / 4) + DataSize
                        sHexValue = sHexValue.Insert(0, "0")
                    Loop
                    If Not sHexValue.Length >= CInt(iBitSignificance / 4) + DataSize Then Return

                    ' Reversing puts the least significant hex digit at index 0, so the field
                    ' starts at index iBitSignificance/4, and the taken digits are reversed back
                    ' before parsing. Example: group 0x02345A78 gives 2345A78, reversed 87A5432;
                    ' with iBitSignificance 8 and DataSize 2 the substring is A5, read as 5A = 90.
                    sHexValue = StrReverse(sHexValue)
                    Dim iValue As Integer = Convert.ToUInt32(StrReverse(sHexValue.Substring(iBitSignificance / 4, DataSize)), 16)

                    Dim oNewIndex As sComboBoxElement
                    Try
                        ' Both the combo box handler and the current text-field handler are
                        ' detached, so the selection and text written below trigger neither
                        ' changeIndex nor ChangeTextComboBox or ChangeText.
                        RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                        If bShowComboBox Then
                            RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                        Else
                            RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                        End If

                        For Each cbElement In aShowComboBox
                            ' Remembers the last flagged entry as the fallback for an unmatched
                            ' value.
                            If cbElement.bTextfieldNeeded Then
                                oNewIndex = cbElement
                            End If
                            '2. if search textbox value is forund show combobox item
                            If cbElement.iValue = iValue Then
                                oComboBox.SelectedItem = cbElement
                                oTextFieldControl.Text = cbElement.iValue
                                Return
                            End If
                        Next
                        '3.else set textfield value = new value and combobox to "other???"
                        oComboBox.SelectedItem = oNewIndex
                        oTextFieldControl.Text = iValue
                    Finally
                        AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                        If bShowComboBox Then
                            AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                        Else
                            AddHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                        End If
                    End Try
                End If
            End If
        End Sub

        '####################################
        '#Text changed manually goes for both
        Private Sub ChangeText(oTB As Object, sNewValue As String, bExceededDataDefinition As Boolean)
            '1 bit data 
            If bShowGroupElement AndAlso Not bShowComboBox Then
                ' Single-bit mode: sNewValue is the group value, and bit iBit sets the checkbox
                ' and the text field to 1 or 0. Example: group 5 (binary 101) with iBit 2 gives 5
                ' And 4 = 4, so the box is checked and the field reads 1.
                If sNewValue.Length Then
                    Dim i As Integer = CInt(sNewValue)
                    Try
                        ' Detached so setting Checked here does not run ChangeChecked and rewrite
                        ' the group value.
                        RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                        If i And CInt(Math.Pow(2, ShowValueCheckBox.iBit)) Then
                            ShowValueCheckBox.cbValueCheckBox.Checked = True
                            oTextFieldControl.Text = "1"
                        Else
                            ShowValueCheckBox.cbValueCheckBox.Checked = False
                            oTextFieldControl.Text = "0"
                        End If

                    Finally
                        AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                    End Try
                End If
                'only combobox but no groupelement... So the group element is not visibvel
            ElseIf bShowComboBox And Not bShowGroupElement Then
                ' Combo-only branch: sNewValue is read as the parameter's own value and matched
                ' against the combo entries. After the matching or fallback entry is selected, the
                ' Finally block merges the value into tfGroup when one exists.
                Dim oNewIndex As New sComboBoxElement
                ' -1 marks that no value was parsed; it stays -1 for empty text, which skips
                ' CalcGroup in the Finally block, and an entered value of -1 is treated the same
                ' way.
                Dim iNewValue As Integer = -1
                Try
                    RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                    ' Detaching tfGroup's ChangeText keeps the group write from re-entering this
                    ' method.
                    If Not tfGroup Is Nothing Then RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText

                    'search value for group textbox and search for it in combobox
                    'Calculate group if there is a group
                    'if combobox shows it -> also reset the text in Gropu textbox
                    If bShowComboBox Then
                        '2. if searched value is in combobox -> show it in combobox
                        For Each cbElement In aShowComboBox
                            If Not sNewValue.Equals("") Then
                                If Not ComboBox Is Nothing Then
                                    If cbElement.bTextfieldNeeded Then
                                        oNewIndex = cbElement
                                    End If
                                    ' '     and check if searchvalue equals one combobox value.
                                    iNewValue = CInt(sNewValue)
                                    If cbElement.iValue = iNewValue Then
                                        ComboBox.SelectedItem = cbElement
                                        ' Return still runs the Finally block, so a matched value
                                        ' is merged into the group as well.
                                        Return
                                    End If
                                End If
                            End If
                        Next
                        '3. else set combobox to other
                        oComboBox.SelectedItem = oNewIndex
                    End If
                Finally
                    ' Runs for matched and unmatched values alike once sNewValue has been parsed.
                    If Not iNewValue = -1 And Not tfGroup Is Nothing Then
                        CalcGroup(iNewValue)
                    End If
                    If Not tfGroup Is Nothing Then AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText
                    AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                End Try
                ' bits multiple
            Else
                ' Remaining cases (combo box together with group element, or neither flag):
                ' sNewValue is the group value. This parameter's field is extracted the same way
                ' as in GroupChangeTextComboGroup and then shown in the combo box and the text
                ' field.
                If sNewValue.Length Then
                    Dim sHexValue As String = Hex(CInt(sNewValue))
                    Do Until sHexValue.Length >= CInt(iBitSignificance / 4) + DataSize
                        sHexValue = sHexValue.Insert(0, "0")
                    Loop

                    If Not sHexValue.Length >= CInt(iBitSignificance / 4) + DataSize Then Return

                    ' Least significant hex digit moves to index 0; the field's digits are taken
                    ' from there and reversed back before parsing as hex.
                    sHexValue = StrReverse(sHexValue)
                    Dim iValue As Integer = Convert.ToUInt32(StrReverse(sHexValue.Substring(iBitSignificance / 4, DataSize)), 16)

                    Dim oNewIndex As New sComboBoxElement
                    Try
                        ' Detached for the same reason as in GroupChangeTextComboGroup: the writes
                        ' below must not start changeIndex or the text-field handler.
                        RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                        If bShowComboBox Then
                            RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                        Else
                            RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                        End If

                        For Each cbElement In aShowComboBox
                            'save last "new index" element in oNewIndex to replace it later if there is no match in Combobox
                            If cbElement.bTextfieldNeeded Then
                                oNewIndex = cbElement
                            End If
                            '2. if search textbox value is forund show combobox item
                            If cbElement.iValue = iValue Then
                                oComboBox.SelectedItem = cbElement
                                '       sets textfield
                                oTextFieldControl.Text = cbElement.iValue
                                Return
                            End If
                        Next
                        '3.else set textfield value = new value and combobox to other
                        '       sets textfield
                        oComboBox.SelectedItem = oNewIndex
                        oTextFieldControl.Text = iValue
                    Finally
                        AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                        If bShowComboBox Then
                            AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                        Else
                            AddHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                        End If
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles a click on the single-bit checkbox: it sets or toggles bit iBit in the group
        ''' textbox and writes 1 or 0 into the text field.
        ''' </summary>
        Private Sub ChangeChecked(sender As Object, e As EventArgs)
            Dim iNewGroupValue As Integer = 0
            Try
                ' Detached so writing the new group text does not run ChangeText, which would in
                ' turn rewrite the checkbox and the field.
                RemoveHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
                If ShowValueCheckBox.cbValueCheckBox.Checked Then
                    ' Checked ORs the bit in: group 10 with iBit 0 becomes 11.
                    iNewGroupValue = CInt(ShowValueCheckBox.tfGroup.Text) Or CInt(Math.Pow(2, ShowValueCheckBox.iBit))
                    oTextFieldControl.Text = "1"
                Else
                    ' Xor flips the bit, so it clears it only if it was set, which holds while the
                    ' checkbox mirrors the group value: group 10 with iBit 1 becomes 8.
                    iNewGroupValue = CInt(ShowValueCheckBox.tfGroup.Text) Xor CInt(Math.Pow(2, ShowValueCheckBox.iBit))
                    oTextFieldControl.Text = "0"
                End If
                ShowValueCheckBox.tfGroup.Text = iNewGroupValue
            Finally
                AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
            End Try
        End Sub

        ''' <summary>
        ''' Public resync: passes the group text when a group textbox exists, otherwise the text
        ''' field's own text, through ChangeText as if it had just been entered.
        ''' </summary>
        Public Sub ChangeTextfield()
            If tfGroup Is Nothing Then
                ChangeText(Me, TextFieldControl.Text, True)
            Else
                ChangeText(Me, tfGroup.Text, True)
            End If
        End Sub

        ''' <summary>
        ''' One combo box entry: ToString supplies the shown text, iValue the stored value, and
        ''' bTextfieldNeeded marks an entry that can stand for any value not matched by another
        ''' entry.
        ''' </summary>
        Public Structure sComboBoxElement
            Public sDisplayedText As String
            Public iValue As Integer

            Public bTextfieldNeeded As Boolean

            Public Sub New(ByVal sDisplayedText As String, ByVal iValue As Integer, Optional ByVal bTextFieldNeeded As Boolean = False)
                Me.sDisplayedText = sDisplayedText
                Me.iValue = iValue
                Me.bTextfieldNeeded = bTextFieldNeeded
            End Sub
            Public Overrides Function ToString() As String
                Return sDisplayedText
            End Function
        End Structure


        ''' <summary>
        ''' Single-bit view: iBit is the bit index inside the group value held in tfGroup, and the
        ''' constructor creates a fresh CheckBox. As a structure it is copied by value, but the
        ''' copies refer to the same CheckBox and textbox objects, so handlers attached through any
        ''' copy act on the same controls.
        ''' </summary>
        Public Structure sCheckBoxElement
            Public sDisplayedText As String
            Public iBit As Integer
            Public cbValueCheckBox As CheckBox
            Public enEligibility As EnumUserRights
            Public tfGroup As EnhancedTextbox

            Public Sub New(ByVal sDisplayedText As String, ByVal iBit As Integer, ByVal enEligibility As EnumUserRights, ByVal tfGroup As EnhancedTextbox)
                Me.sDisplayedText = sDisplayedText
                Me.iBit = iBit
                Me.enEligibility = enEligibility
                Me.cbValueCheckBox = New CheckBox
                Me.tfGroup = tfGroup
            End Sub

            Public Overrides Function ToString() As String
                Return sDisplayedText
            End Function
        End Structure

        Public Property ShowValueCheckBox() As sCheckBoxElement
            Get
                Return oValueCheckBox
            End Get
            Set(ByVal value As sCheckBoxElement)
                oValueCheckBox = value
                ' Each assignment attaches both handlers to the controls of the structure being
                ' assigned.
                AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
            End Set
        End Property
        Private _bShowGroupElement As Boolean
        ''' <summary>
        ''' Together with bShowComboBox it selects the branch: group only means a single bit shown
        ''' by the checkbox, combo only means the value is matched against combo entries, and both
        ''' means the value is packed in the group textbox and shown in the combo box.
        ''' </summary>
        Public Property bShowGroupElement() As Boolean
            Get
                Return _bShowGroupElement
            End Get
            Set(ByVal value As Boolean)
                _bShowGroupElement = value
            End Set
        End Property
        Public Property ChosenCheckBox() As CheckBox
            Get
                Return oChosenCheckBox
            End Get
            Set(ByVal value As CheckBox)
                oChosenCheckBox = value
            End Set
        End Property
        Private _bShowChosenCheckBox As Boolean
        Public Property bShowChosenCheckBox() As Boolean
            Get
                Return _bShowChosenCheckBox
            End Get
            Set(value As Boolean)
                _bShowChosenCheckBox = value
            End Set
        End Property
        Private _enGroupType As MotherParameterSet.enumGroupType
        Public Property enGroupType() As MotherParameterSet.enumGroupType
            Get
                Return _enGroupType
            End Get
            Set(ByVal value As MotherParameterSet.enumGroupType)
                _enGroupType = value
            End Set
        End Property

        Private _iBitSignificance As Integer
        ''' <summary>
        ''' Bit position of this parameter's lowest bit in the group value; the code divides it by 4
        ''' to index hex digits, so the field is read and written on nibble boundaries.
        ''' </summary>
        Public Property iBitSignificance() As Integer
            Get
                Return _iBitSignificance
            End Get
            Set(ByVal value As Integer)
                _iBitSignificance = value
            End Set
        End Property

        Public Property tfGroup() As EnhancedTextbox
            Get
                Return otfGroup
            End Get
            Set(ByVal value As EnhancedTextbox)
                otfGroup = value
                ' GroupChangeTextComboGroup runs on Validated, after the group textbox has passed
                ' validation, not on each keystroke.
                AddHandler tfGroup.Validated, AddressOf GroupChangeTextComboGroup
            End Set
        End Property
        ''' <summary>
        ''' Passed to sDependentFunction; while it is Nothing the dependent function is not called.
        ''' </summary>
        Private _oParameterObject As clsOneMCDParameterSet
        Public Property oParameterObject() As clsOneMCDParameterSet
            Get
                Return _oParameterObject
            End Get
            Set(ByVal value As clsOneMCDParameterSet)
                _oParameterObject = value
            End Set
        End Property
        Private _bMotherParameter As Boolean
        Public Property bMotherParameter() As Boolean
            Get
                Return _bMotherParameter
            End Get
            Set(ByVal value As Boolean)
                _bMotherParameter = value
            End Set
        End Property
    End Class
End Namespace
