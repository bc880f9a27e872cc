Imports Garrovik.UserControls
Imports System.Windows.Forms


Namespace ObjectData
Public Class LOGICdriveParameter
    Inherits clsLOGICdriveAFParameter

#Region "Basics"
    ''' <summary>Size of data area</summary>
    Public Property DataSize As EnumDataSize
    ''' <summary>User rights group that are allowed to access this parameter</summary>
    Public Property Eligibility As EnumUserRights

    ''' <summary>Hardware ID, in which this parameter is contained.</summary>
    Public Property iHardwareID As Int32

    ''' <summary>Short name of parameter</summary>
    Public Overrides Property Name As String
        Get
            ' Name reads and writes the label, so TextControl must be assigned first.
            Return TextControl.Text
        End Get
        Set(value As String)
            TextControl.Text = value
        End Set
    End Property

    ''' <summary>Current value of parameter as string</summary>
    Public Overrides Property Value As String
        Get
            ' Value reads and writes the text field, so TextFieldControl must be assigned first.
            Return TextFieldControl.Text
        End Get
        Set(value As String)
            TextFieldControl.Text = value
        End Set
    End Property

    Private oTextFieldControl As EnhancedTextbox
    ''' <summary>
    ''' The setter reads bShowComboBox, bShowGroupElement, ComboBox and ShowValueCheckBox, so those
    ''' must be assigned before this property. In combobox mode ComboBox must not be Nothing,
    ''' because ChangeTextComboBox detaches its event during the initial sync run here.
    ''' </summary>
    Public Property TextFieldControl As EnhancedTextbox
        Get
            Return oTextFieldControl
        End Get
        Set(value As EnhancedTextbox)
            oTextFieldControl = value
            AddHandler oTextFieldControl.EventValidUserInput, Sub(oTB As Object, sNewValue As String, bExceededDataDefinition As Boolean)
                                                                  ' Writes the base value rather than Me.Value, whose
                                                                  ' setter would write back into the text field that
                                                                  ' raised the event.
                                                                  MyBase.Value = sNewValue
                                                              End Sub
            If Me.bShowComboBox Then
                AddHandler oTextFieldControl.TextChanged, AddressOf Me.ChangeTextComboBox
                ChangeTextComboBox(Me, Nothing)
            End If
            If Me.bShowGroupElement And Not Me.bShowComboBox Then
                AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
                ChangeText(Me, ShowValueCheckBox.tfGroup.Text, False)
            End If
        End Set
    End Property

    Public Property TextControl As Label
    Public Property UnitControl As Label
    Public Property BorderControl As Label

    Public Overrides Property Verify As EnumVerify
    Public Property ParameterTypEnum As EnumParameterType
    'Needed for Presettings Automatic Function

    Public Overrides Property WriteProtectionEnum As EnumWriteProtection


#End Region

#Region "ComboBox"
    ' New Properties needed to change combobox's index when text has been changed
    Private oComboBox As ComboBox
    Public Property ComboBox As ComboBox
        Get
            Return oComboBox
        End Get
        Set(value As ComboBox)
            oComboBox = value
            If Me.bShowGroupElement Then
                AddHandler oComboBox.SelectedIndexChanged, AddressOf changeIndex
            End If
        End Set
    End Property

    Private Sub changeIndex(ByVal sender As Object, ByVal evt As EventArgs)
        If Me.bShowComboBox Then
            ' Handlers are detached while the field text is set below, so the text change does not
            ' run back into the combobox sync.
            RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
        Else
            RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
        End If
        ' call function to change value/group
        oTextFieldControl.Text = CType(oComboBox.SelectedItem, sComboBoxElement).iValue
        ' The dependent function runs only when both it and the parameter set object are assigned.
        If (Not sDependentFunction Is Nothing) AndAlso (Not oParameterObject Is Nothing) Then
            sDependentFunction(ID, oParameterObject)
        End If
        If Me.bShowComboBox AndAlso Me.bShowGroupElement Then
            Call CalcGroup(CType(oComboBox.SelectedItem, sComboBoxElement).iValue)
        End If
        If Me.bShowComboBox Then
            AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
        Else
            AddHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
        End If
    End Sub

    ' Change function when keyboard input is used or text is changed (keeps index of combobox a the right state)
    Private Sub ChangeTextComboBox(ByVal oTB As Object, ByVal e As EventArgs)
        Dim iIndexBackup As sComboBoxElement = New sComboBoxElement()
        Dim iNewValue As Integer
        Try
            ' changeIndex is detached so that selecting the matching item does not write the text
            ' field again.
            RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
            ' compare values from combobox
            ' to find index
            For Each VARIABLE As sComboBoxElement In Me.aShowComboBox
                ' The loop keeps the last entry flagged bTextfieldNeeded as the fallback
                ' selection. With none flagged, the fallback is a default element with value 0 and
                ' no text. Empty text matches nothing and goes straight to the fallback.
                If oTextFieldControl.Text.Equals("") = False AndAlso Not ComboBox Is Nothing Then
                    If VARIABLE.bTextfieldNeeded Then
                        ' backup needed entry
                        iIndexBackup = VARIABLE
                    End If
                    ' CInt throws on non-numeric text, and the Finally still reattaches
                    ' changeIndex.
                    If VARIABLE.iValue = CInt(oTextFieldControl.Text) Then
                        ' write data into combobox
                        ComboBox.SelectedItem = VARIABLE
                        If (Not sDependentFunction Is Nothing) AndAlso (Not oParameterObject Is Nothing) Then
                            sDependentFunction(ID, oParameterObject)
                        End If
                        If Me.bShowGroupElement AndAlso Me.bShowComboBox Then
                            Call CalcGroup(VARIABLE.iValue)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            ' in case the value for combobox index wasn't found
            ' no need for textfield variable because it's not found anywhere
            ' go to index ButtonNeeded
            ComboBox.SelectedItem = iIndexBackup
            If (Not sDependentFunction Is Nothing) AndAlso (Not oParameterObject Is Nothing) Then
                sDependentFunction(ID, oParameterObject)
            End If
            If Me.bShowGroupElement AndAlso Me.bShowComboBox Then
                If TextFieldControl.Text.Length < 1 Then
                    Exit Sub
                End If
                iNewValue = CInt(TextFieldControl.Text())
                ' A typed value that matches no entry is written to the group as it is.
                Call CalcGroup(iNewValue)
            End If
        Finally
            AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
        End Try
    End Sub

    ' Update tfGroup with current data for combobox if group does contain data for combobox (just write value )
    Private Sub CalcGroup(ByVal iValue As Integer)
        ' remove/add eventhandler to avoid circle
        RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText
        Dim iTemp As UInteger
        Dim iNewGroupValue As Integer
        ' call function to change data
        iTemp = 0
        ' Builds a seven-hex-digit keep mask. Digits iBitSignificance/4 through iBitSignificance/4
        ' + DataSize - 1 become 0 and all others become F. For iBitSignificance 8 and DataSize 2
        ' the mask is &HFFF00FF.
        For i As Integer = 6 To 0 Step -1
            iTemp = iTemp << 4
            ' '/' is floating-point division here, so iBitSignificance is expected to be a
            ' multiple of 4 for this digit range to line up with the bit shift below.
            If (iBitSignificance / 4 <= i) AndAlso (i <= (iBitSignificance / 4) + CInt(DataSize - 1)) Then
            Else
                iTemp = iTemp + 15
            End If
        Next
        ' This clears this parameter's digits and ORs in the new value. Group &H123456 with offset
        ' 8, size 2 and iValue &H3A gives &H120056 Or &H3A00 = &H123A56. iValue must fit in
        ' DataSize digits, otherwise its higher bits land in the neighbouring digits. An empty or
        ' negative group text makes CUInt throw.
        iNewGroupValue = CInt(CUInt(tfGroup.Text) And iTemp) Or (iValue << Me.iBitSignificance)
        tfGroup.Text = CStr(iNewGroupValue)
        AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText
    End Sub

    ' Update display data of combobox/textfield when data changes in group
    Private Sub GroupChangeTextComboGroup(ByVal oTB As Object, ByVal bExceededDataDefinition As EventArgs)
        Dim sTextValue As String
        sTextValue = tfGroup.Text
        ' if group has no CB (changes checkboxes) -> change index
        If Me.bShowGroupElement AndAlso Not Me.bShowComboBox Then
            If tfGroup.Text.Length = 0 Then
                Exit Sub
            End If
            Dim iNewValue2 As Integer
            iNewValue2 = CInt(sTextValue)
            Try
                RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                ' iBit must be 0 to 30, because CInt(2 ^ 31) overflows and throws.
                If (iNewValue2 And CInt(2 ^ ShowValueCheckBox.iBit)) <> 0 Then
                    ShowValueCheckBox.cbValueCheckBox.Checked = True
                Else
                    ShowValueCheckBox.cbValueCheckBox.Checked = False
                End If
            Finally
                AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
            End Try
            ' group contains CB -> change selected item
        Else
            Dim sHexValue As String
            Dim iParameterValue As Integer
            If sTextValue.Length = 0 Then
                Exit Sub
            End If
            sHexValue = Hex(CInt(sTextValue))
            ' Hex gives no leading zeros, so a small group value is left-padded with zeros, as in
            ' ChangeText, to still yield this parameter's digits.
            Do Until sHexValue.Length >= CInt(Me.iBitSignificance / 4) + Me.DataSize
                sHexValue = sHexValue.Insert(0, "0")
            Loop
            If sHexValue.Length < CInt(Me.iBitSignificance / 4) + Me.DataSize Then
                Exit Sub
            End If
            sHexValue = StrReverse(sHexValue)
            ' Reversing puts the least significant hex digit at index 0, so the substring starts
            ' at this parameter's digit offset. Reversing again restores normal order for parsing.
            ' For group &H123A56, offset 8 and size 2, "65A321" gives "A3", which reverses to "3A"
            ' = 58.
            iParameterValue = CUInt(Convert.ToUInt32(StrReverse(sHexValue.Substring(Me.iBitSignificance / 4, Me.DataSize)), 16))
            Dim iIndexBackup As sComboBoxElement = New sComboBoxElement()
            Try
                RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                ' if combobox is shown
                If Me.bShowComboBox Then
                    RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                Else
                    RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
                End If
                ' compare values from combobox with paramter value from group
                ' to find index
                For Each VARIABLE As sComboBoxElement In Me.aShowComboBox
                    If VARIABLE.bTextfieldNeeded = True Then ' if param value is not shown -> find the field which is shwon with optionbutton (needed for special cases like P.51)
                        iIndexBackup = VARIABLE
                    End If
                    If VARIABLE.iValue = iParameterValue Then
                        ' write data into combobox
                        oComboBox.SelectedItem = VARIABLE
                        ' write data into textfield
                        oTextFieldControl.Text = VARIABLE.iValue
                        Exit Sub
                    End If
                Next
                ' in case the value for combobox index wasn't found
                'this means by default parameter needs to be written in combobox textfield
                oComboBox.SelectedItem = iIndexBackup
                oTextFieldControl.Text = iParameterValue
            Finally
                AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                ' if combobox is shown
                If Me.bShowComboBox Then
                    AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                Else
                    AddHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
                End If
            End Try
        End If
    End Sub

    ' ShowValueCheckBox value change based on tfGroup value change
    ' Should be no need to convert new tfGroup value to hex as the value in dec will simply be broken down bit per bit for the target ShowValueCheckBox
    ' Update tfGroup according to new values
    '########## CAREFUL -> the iBit value of ShowValueCheckBox is what matters here and NOT those of ShowComboBox ##############
    Private Sub ChangeText(ByVal oTB As Object, ByVal sNewValue As String, ByVal bExceededDataDefinition As Boolean)
        ' if group has no CB (changes checkboxes) -> change index
        If Me.bShowGroupElement AndAlso Not Me.bShowComboBox Then
            ' Checkbox mode: sNewValue is the group value and only bit iBit is read. The text
            ' field mirrors that bit as "1" or "0".
            Dim iNewValue2 As Integer
            If sNewValue.Length = 0 Then
                Exit Sub
            End If
            iNewValue2 = CInt(sNewValue)
            Try
                RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                If (iNewValue2 And CInt(2 ^ ShowValueCheckBox.iBit)) <> 0 Then
                    ShowValueCheckBox.cbValueCheckBox.Checked = True
                    oTextFieldControl.Text = "1"
                Else
                    ShowValueCheckBox.cbValueCheckBox.Checked = False
                    oTextFieldControl.Text = "0"
                End If
            Finally
                AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
            End Try
            ' group does not contain CB -> do like tfGroup and change tfPresetElement
        ElseIf Me.bShowComboBox And Not Me.bShowGroupElement Then
            ' Combobox without group: sNewValue is this parameter's own value and is matched
            ' against the entries by value.
            Dim iIndexBackup As sComboBoxElement = New sComboBoxElement()
            Dim iTextfieldBackup As Integer
            iTextfieldBackup = -1
            Try
                RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                If Not tfGroup Is Nothing Then
                    RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText
                End If
                If Me.bShowComboBox Then
                    ' compare values from combobox with paramter value from group
                    ' to find index
                    For Each VARIABLE As sComboBoxElement In Me.aShowComboBox
                        If sNewValue.Equals("") = False AndAlso Not ComboBox Is Nothing Then
                            If VARIABLE.bTextfieldNeeded Then
                                ' backup needed entry
                                iIndexBackup = VARIABLE
                            End If
                            ' backup needed entry
                            iTextfieldBackup = CInt(sNewValue)
                            If VARIABLE.iValue = iTextfieldBackup Then
                                ' write data into combobox
                                ComboBox.SelectedItem = VARIABLE
                                Exit Sub
                            End If
                        End If
                    Next
                    ' in case the value for combobox index wasn't found
                    'this means by default parameter needs to be written in combobox textfield
                    oComboBox.SelectedItem = iIndexBackup
                End If
            Finally
                ' This also runs after the Exit Sub on a match, so the group is updated whether or
                ' not an entry was found. -1 marks that no value was parsed, so a typed value of
                ' -1 is never written to the group.
                If Not iTextfieldBackup = -1 And Not tfGroup Is Nothing Then
                    Call CalcGroup(iTextfieldBackup)
                End If
                If Not tfGroup Is Nothing Then
                    AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText
                End If

                AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
            End Try
        Else
            ' In the remaining modes sNewValue is the packed group value, and this parameter's
            ' digits are extracted from it.
            Dim sHexValue As String
            Dim iParameterValue As Integer
            If sNewValue.Length = 0 Then
                Exit Sub
            End If
            sHexValue = Hex(CInt(sNewValue))
            ' Left-pads with zeros so a small group value still yields this parameter's digits.
            ' For example, &H56 with offset 8 and size 2 becomes "0056" and the field reads 0.
            ' After this loop the length check below never exits.
            Do Until sHexValue.Length >= CInt(Me.iBitSignificance / 4) + Me.DataSize
                sHexValue = sHexValue.Insert(0, "0")
            Loop
            If sHexValue.Length < CInt(Me.iBitSignificance / 4) + Me.DataSize Then
                Exit Sub
            End If
            sHexValue = StrReverse(sHexValue)
            iParameterValue = CUInt(Convert.ToUInt32(StrReverse(sHexValue.Substring(Me.iBitSignificance / 4, Me.DataSize)), 16))
            Dim iIndexBackup As sComboBoxElement = New sComboBoxElement()
            Try
                RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                ' if combobox is shown
                If Me.bShowComboBox Then
                    RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                Else
                    RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
                End If
                ' compare values from combobox with paramter value from group
                ' to find index
                For Each VARIABLE As sComboBoxElement In Me.aShowComboBox
                    If VARIABLE.bTextfieldNeeded = True Then ' if param value is not shown -> find the field which is shwon with optionbutton (needed for special cases like P.51)
                        iIndexBackup = VARIABLE
                    End If
                    If VARIABLE.iValue = iParameterValue Then
                        ' write data into combobox
                        oComboBox.SelectedItem = VARIABLE
                        ' write data into textfield
                        oTextFieldControl.Text = VARIABLE.iValue
                        Exit Sub
                    End If
                Next
                ' in case the value for combobox index wasn't found
                'this means by default parameter needs to be written in combobox textfield
                oComboBox.SelectedItem = iIndexBackup
                oTextFieldControl.Text = iParameterValue
            Finally
                AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                ' if combobox is shown
                If Me.bShowComboBox Then
                    AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                Else
                    AddHandler oTextFieldControl.EventValidUserInput, AddressOf Me.ChangeText
                End If
            End Try
        End If
    End Sub
#End Region

#Region "CheckBox/Enable"
    ' New Properties needed to change checkbox state when group value has been changed
    Private oValueCheckBox As sCheckBoxElement
    Public Property ShowValueCheckBox As sCheckBoxElement
        Get
            Return oValueCheckBox
        End Get
        Set(value As sCheckBoxElement)
            oValueCheckBox = value
            ' ShowValueCheckBox returns a copy of the structure, but the checkbox and group box
            ' are references, so these handlers land on the shared controls.
            AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
            AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
        End Set
    End Property

    ' tfGroup value change based on ShowValueCheckBox value change
    ' Update tfGroup according to new values
    '########## CAREFUL -> the iBit value of ShowValueCheckBox is what matters here and NOT those of ShowComboBox ##############
    Private Sub ChangeChecked(ByVal sender As Object, ByVal e As EventArgs)
        Dim iNewGroupValue As Integer
        ' call function to change data
        iNewGroupValue = 0
        Try
            RemoveHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
            If ShowValueCheckBox.cbValueCheckBox.Checked = True Then
                iNewGroupValue = CInt(ShowValueCheckBox.tfGroup.Text) Or CInt(2 ^ ShowValueCheckBox.iBit)
                oTextFieldControl.Text = "1"
            Else
                ' Xor toggles the bit, so it is cleared only while the group text still has it
                ' set, which holds when the checkbox was last synced from the group. An empty
                ' group text makes CInt throw, and the Finally still reattaches ChangeText.
                iNewGroupValue = CInt(ShowValueCheckBox.tfGroup.Text) Xor CInt(2 ^ ShowValueCheckBox.iBit)
                oTextFieldControl.Text = "0"
            End If
            ShowValueCheckBox.tfGroup.Text = CStr(iNewGroupValue)
        Finally
            AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
        End Try
    End Sub

#End Region

#Region "Group"
    ' New Properties needed to change group's bits when text has been changed
    Private otfGroup As EnhancedTextbox
    Public Property tfGroup As EnhancedTextbox
        Get
            Return otfGroup
        End Get
        Set(value As EnhancedTextbox)
            otfGroup = value
            ' Validated fires only after the box has been validated, so group edits reach the
            ' combobox, text field or checkbox only then.
            AddHandler tfGroup.Validated, AddressOf GroupChangeTextComboGroup
        End Set
    End Property

    Public Property bShowGroupElement As Boolean
    Public Property ChosenCheckBox As CheckBox
    Public Property bShowChosenCheckBox As Boolean

    Public Property enGroupType As MotherParameterSet.enumGroupType
#End Region

#Region "ShowComboBox"
    ' aShowComboBox holds all combobox .text and .iValue
    Public Property aShowComboBox As sComboBoxElement()
    ' bShowComboBox defines if we're working with combobox mode
    Public Property bShowComboBox As Boolean
    ' holds index of bit significance related to group of parameter
    Public Property iBitSignificance As Int32
    ' holds parameter object for whole parameterclass
    Public Property oParameterObject As clsOneMCDParameterSet
    Public Property bMotherParameter As Boolean
#End Region


#Region "Framework for FUNCTIONS"

    ''' <summary>
    ''' This is a structure, so two elements compare equal by their field values, and assigning
    ''' SelectedItem finds the item by that equality.
    ''' </summary>
    Public Structure sComboBoxElement
        Public sDisplayedText As String
        Public iValue As Integer
        Public bTextfieldNeeded As Boolean

        Public Sub New(ByVal sDisplayedText As String, ByVal iValue As Integer, Optional bTextFieldNeeded As Boolean = False)
            Me.sDisplayedText = sDisplayedText
            Me.iValue = iValue
            Me.bTextfieldNeeded = bTextFieldNeeded
        End Sub

        Public Overrides Function ToString() As String
            Return sDisplayedText
        End Function
    End Structure


    Public Structure sCheckBoxElement
        Public sDisplayedText As String
        Public iBit As Int32
        Public cbValueCheckBox As CheckBox
        Public enEligibility As EnumUserRights
        Public tfGroup As EnhancedTextbox

        Public Sub New(ByVal sDisplayedText As String, ByVal iBit As Int32, ByVal enEligibility As EnumUserRights, ByVal tfGroup As EnhancedTextbox)
            Me.sDisplayedText = sDisplayedText
            Me.iBit = iBit
            Me.enEligibility = enEligibility
            ' Each element gets its own new CheckBox. Copies of the structure share it and the
            ' group text box.
            Me.cbValueCheckBox = New CheckBox
            Me.tfGroup = tfGroup
        End Sub

        Public Overrides Function ToString() As String
            Return sDisplayedText
        End Function
    End Structure

    Public sConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue
    Public sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction

#End Region


    Public Sub ChangeTextfield()
        If tfGroup Is Nothing Then
            ' ChangeText does not read the third argument.
            ChangeText(Me, (Me.TextFieldControl.Text()), True)
        Else
            ChangeText(Me, (tfGroup.Text()), True)
        End If


    End Sub
End Class
End Namespace
