Imports GarroVik.UserControls
Imports System.Windows.Forms
Imports GarroVik.Class.clsGarroVik
Imports GarroVik.ObjectData

Namespace ObjectData
''' <summary>
''' This class contains all information about a
''' LOGICdriveParameter, which is a parameter that is linked to the LOGICdrive.
''' </summary>
Public Class LOGICdriveParameter
    Inherits clsLOGICdriveAFParameter

#Region "Public declarations"

    ''' <summary>
    ''' Creates convert Function, which can be used to convert a Parameter into a String.
    ''' </summary>
    Public sConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue

    Public sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction

    ''' <summary>
    ''' This struct is used for the combobox. It reassembles a single object of the combobox
    ''' </summary>
    ''' <remarks></remarks>
    Structure sComboBoxElement
        ''' <summary>
        ''' The text that will be displayed for an element in the comboBox set
        ''' </summary>
        ''' <remarks></remarks>
        Public sDisplayedText As String
        ''' <summary>
        ''' the value, that will be written to the HW
        ''' </summary>
        ''' <remarks></remarks>
        Public iValue As Integer
        ''' <summary>
        ''' Marks the entry selected when a value matches no entry; if several are flagged, the last
        ''' one in aShowComboBox wins.
        ''' </summary>
        Public bTextfieldNeeded As Boolean

        Public Sub New(sDisplayedText As String, iValue As Integer, Optional bTextFieldNeeded As Boolean = False)
            Me.sDisplayedText = sDisplayedText
            Me.iValue = iValue
            Me.bTextfieldNeeded = bTextFieldNeeded
        End Sub

        ''' <summary>
        ''' The combo box displays items through ToString. SelectedItem matching uses
        ''' ValueType.Equals, which compares all fields, so an equal copy selects the listed entry.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sDisplayedText
        End Function

    End Structure

    Structure sCheckBoxElement
        ''' <summary>
        ''' The text that will be displayed next to the corresponding checkbox
        ''' </summary>
        Public sDisplayedText As String
        ''' <summary>
        ''' the number of the bit. The least significant bit has number 0
        ''' </summary>
        Public iBit As Integer
        ''' <summary>
        ''' this checkbox corresponds to the bits. Negative values get maxValue added. Maximum: 255
        ''' </summary>
        ''' <remarks></remarks>
        Public cbValueCheckBox As CheckBox
        ''' <summary>
        ''' sets the eligibility of the parameter
        ''' (can also be set without checkbox)
        ''' </summary>
        Public enEligibility As EnumUserRights
        ''' <summary>
        ''' displays the value of the group
        ''' </summary>
        ''' <remarks></remarks>
        Public tfGroup As EnhancedTextbox

        Public Sub New(sDisplayedText As String,
                       iBit As Integer,
                       enEligibility As EnumUserRights,
                       tfGroup As EnhancedTextbox)
            Me.sDisplayedText = sDisplayedText
            Me.iBit = iBit
            Me.enEligibility = enEligibility
            ' Each element owns a new CheckBox. Because sCheckBoxElement is a structure, copies
            ' returned by ShowValueCheckBox are separate values but still share this checkbox and
            ' the group textbox.
            cbValueCheckBox = New CheckBox()
            Me.tfGroup = tfGroup

        End Sub


        Public Overrides Function ToString() As String
            Return sDisplayedText
        End Function

    End Structure

#End Region


#Region "Private member-variables"
    Private oTextFieldControl As EnhancedTextbox
    Private oComboBox As ComboBox
    Private oValueCheckBox As sCheckBoxElement
    Private oChosenCheckBox As CheckBox

    Private otfGroup As EnhancedTextbox
    Private _DataSize As EnumDataSize
    Private _Eligibility As EnumUserRights

    Private _iHardwareID As Integer

    Private _TextControl As Label
    Private _UnitControl As Label
    Private _BorderControl As Label

    Private _Verify As EnumVerify
    Private _ParameterTypEnum As EnumParameterType
    Private _WriteProtectionEnum As EnumWriteProtection
    Private _aShowComboBox As sComboBoxElement()
    Private _bShowComboBox As Boolean
    Private _bShowGroupElement As Boolean
    Private _bShowChosenCheckBox As Boolean
    Private _enGroupType As MotherParameterSet.enumGroupType
    Private _iBitSignificance As Integer
    Private _oParameterObject As clsOneMCDParameterSet
    Private _bMotherParameter As Boolean

#End Region

#Region "Public Properties"

    Public Property DataSize() As EnumDataSize
        Get
            Return _DataSize
        End Get
        Set(ByVal value As EnumDataSize)
            _DataSize = value
        End Set
    End Property

    Public Property Eligibility() As EnumUserRights
        Get
            Return _Eligibility
        End Get
        Set(ByVal Value As EnumUserRights)
            _Eligibility = Value
        End Set
    End Property

    Public Property iHardwareID() As Integer
        Get
            Return _iHardwareID
        End Get
        Set(ByVal Value As Integer)
            _iHardwareID = Value
        End Set
    End Property

#Region "Public Properties that are overridden"


    ''' <summary>
    ''' Property for the name of the Parameter. Equivalent to the text that's shown in the TextControl
    ''' </summary>
    ''' <value>Value of the Parameter name </value>
    ''' <returns>the Value of the Parameter name </returns>
    ''' <remarks></remarks>
    Public Overrides Property Name() As String
        Get
            Return TextControl.Text
        End Get
        Set(ByVal Value As String)
            TextControl.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the text field, not MyBase.Value, so it also reflects text set from code.
    ''' </summary>
    Public Overrides Property Value As String
        Get
            Return TextFieldControl.Text
        End Get
        Set(Value As String)
            TextFieldControl.Text = Value
        End Set
    End Property
#End Region

#Region "Public Properties of the controls"
    ''' <summary>
    ''' Property for a linked TextfieldControl of the Parameter.
    ''' Here a member variable is being accessesd too.
    ''' </summary>
    Public Property TextFieldControl() As EnhancedTextbox
        Get
            Return oTextFieldControl
        End Get
        Set(ByVal Value As EnhancedTextbox)
            oTextFieldControl = Value
            'This updates the value if the text-field changes.
            AddHandler oTextFieldControl.EventValidUserInput, Sub(oTB As Object, sNewValue As String, bExceededDataDefinition As Boolean) MyBase.Value = sNewValue
            ' bShowComboBox, bShowGroupElement, ComboBox, aShowComboBox and ShowValueCheckBox are
            ' read here. They must be assigned before this property, because ChangeTextComboBox or
            ' ChangeText runs immediately.
            If bShowComboBox Then
                AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                ChangeTextComboBox(Me, Nothing)
            End If
            If bShowGroupElement And Not bShowComboBox Then
                AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
                ChangeText(Me, ShowValueCheckBox.tfGroup.Text, False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the Label control from which a parameter is rgtead
    ''' </summary>
    ''' <value>Value of the parameter's TextControl </value>
    ''' <returns>the Value of the parameter's TextControl </returns>
    Public Property TextControl() As Label
        Get
            Return _TextControl
        End Get
        Set(ByVal Value As Label)
            _TextControl = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the Label-control on which a Parameter writes it's Unit 
    ''' </summary>
    ''' <value>Value of the parameter's UnitControl </value>
    ''' <returns>the Value of the parameter's UnitControl </returns>
    Public Property UnitControl() As Label
        Get
            Return _UnitControl
        End Get
        Set(ByVal Value As Label)
            _UnitControl = Value
        End Set
    End Property


    ''' <summary>
    ''' This is the Label control of the Parameter's Border. It's mainly just a cosmetic component.
    ''' </summary>
    ''' <value>Value of the paramter's Border Control </value>
    ''' <returns>the Value of the paramter's Border Control </returns>
    Public Property BorderControl() As Label
        Get
            Return _BorderControl
        End Get
        Set(ByVal Value As Label)
            _BorderControl = Value
        End Set
    End Property

#End Region

#Region "Public Properties added in clsLogicDriveParameter"

    ''' <summary>
    ''' If Verify is set to Yes, then the parameter 
    ''' Value will be sent to the HW and checked after writiong it.
    ''' If its set to no the parameter will still be written but not checked.
    ''' </summary>
    ''' <value>Value of wether or not to verify a parameter </value>
    ''' <returns>the Value of wether or not to verify a parameter </returns>
    ''' <remarks>This Property should not be used by itself. It is inherently connected to 
    ''' <see cref="Class.clsLogicDriveDocument">sends Parameter commands</see ></remarks>
    Public Overrides Property Verify() As EnumVerify
        Get
            Return _Verify
        End Get
        Set(ByVal Value As EnumVerify)
            _Verify = Value
        End Set
    End Property

    Public Property ParameterTypEnum() As EnumParameterType
        Get
            Return _ParameterTypEnum
        End Get
        Set(ByVal Value As EnumParameterType)
            _ParameterTypEnum = Value
        End Set
    End Property


    ''' <summary>
    ''' The Parameter can only be changed if  this Property is set 
    ''' to writable or Customer is logged into GarroVik.
    ''' </summary>
    ''' <value>Value of WriteProtection </value>
    ''' <returns>the Value of WriteProtection </returns>
    Public Overrides Property WriteProtectionEnum() As EnumWriteProtection
        Get
            Return _WriteProtectionEnum
        End Get
        Set(ByVal Value As EnumWriteProtection)
            _WriteProtectionEnum = Value
        End Set
    End Property

    ''' <summary>
    ''' ComboBox in which the Parameter can be chosen from a specified number of values 
    ''' which need to be specified in enums in order to keep a proper view on them. 
    ''' </summary>
    ''' <value>the Parameter's ComboBox </value>
    ''' <returns>a Value of the parameter's ComboBox </returns>
    ''' <remarks>For the enum "For display subclass" to work properly one needs to type in a uniqe string index above the corresponding code-line.
    ''' This index should represent the significance of the enum and correspond to that of 
    ''' <see cref="LOGICdriveParameterSet.ShowEnum">ShowEnum</see ></remarks>
    Public Property ComboBox() As ComboBox
        Get
            Return oComboBox
        End Get
        Set(ByVal Value As ComboBox)
            oComboBox = Value
            ' changeIndex is attached here only if bShowGroupElement is already True when ComboBox
            ' is assigned, so the flag has to be set first.
            If bShowGroupElement = True Then
                AddHandler oComboBox.SelectedIndexChanged, AddressOf changeIndex
            End If
        End Set
    End Property


    Public Property aShowComboBox() As sComboBoxElement()
        Get
            Return _aShowComboBox
        End Get
        Set(ByVal Value As sComboBoxElement())
            _aShowComboBox = Value
        End Set
    End Property

    Public Property bShowComboBox() As Boolean
        Get
            Return _bShowComboBox
        End Get
        Set(ByVal Value As Boolean)
            _bShowComboBox = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the checkbox that enables you to control one bit of a group Parameter.
    ''' </summary>
    ''' <value>The Parameter's ValueCheckBox Value </value>
    ''' <returns>The Parameter's ValueCheckBox Value </returns>
    ''' <remarks>This Parameter uses several struct-variables to be successfully computed. 
    ''' In order to use this property one needs to declare and create a new vaiable of 
    ''' <see cref="sCheckBoxElement">this type</see >. 
    ''' One also needs to specify a <see cref="iBit">bit</see > and link the Parameter to 
    ''' a <see cref="tfGroup">group</see >. Please note that placing two Parameters next to one another
    ''' blocks one of the checkboxes due to size issues.</remarks>
    Public Property ShowValueCheckBox() As sCheckBoxElement
        Get
            Return oValueCheckBox
        End Get
        Set(ByVal Value As sCheckBoxElement)
            oValueCheckBox = Value
            ' Each assignment attaches both handlers again. Assigning twice makes each event run
            ' ChangeChecked or ChangeText twice.
            AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
            AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
        End Set
    End Property

    Public Property bShowGroupElement() As Boolean
        Get
            Return _bShowGroupElement
        End Get
        Set(ByVal Value As Boolean)
            _bShowGroupElement = Value
        End Set
    End Property

    ''' <summary>
    ''' This checkbox is mainly made for multiple choice parameters.
    ''' With this one can specify whether or not Parameters should be sent.
    ''' </summary>
    ''' <value>the chosenCheckBox's value (True/False) </value>
    ''' <returns>wether or note the Parameter is chosen or not </returns>
    Public Property ChosenCheckBox() As CheckBox
        Get
            Return oChosenCheckBox
        End Get
        Set(ByVal Value As CheckBox)
            oChosenCheckBox = Value
        End Set
    End Property

    ''' <summary>
    ''' determines whether a parameter has a chosen Checkbox
    ''' </summary>
    ''' <returns></returns>
    Public Property bShowChosenCheckBox As Boolean
        Get
            Return _bShowChosenCheckBox
        End Get
        Set(ByVal value As Boolean)
            _bShowChosenCheckBox = value
        End Set
    End Property

    Public Property enGroupType() As MotherParameterSet.enumGroupType
        Get
            Return _enGroupType
        End Get
        Set(ByVal value As MotherParameterSet.enumGroupType)
            _enGroupType = value
        End Set
    End Property

    Public Property iBitSignificance As Integer
        Get
            Return _iBitSignificance
        End Get
        Set(ByVal value As Integer)
            _iBitSignificance = value
        End Set
    End Property

    ''' <summary>
    ''' Group textfield of a group Parameter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This Parameter uses several struct-variables to be successfully computed. 
    ''' In order to use this property one needs to declare and create a new vaiable of <see cref="sCheckBoxElement">this type</see >. 
    ''' One also needs to specify a <see cref="iBit">bit</see >.</remarks>
    Public Property tfGroup() As EnhancedTextbox
        Get
            Return otfGroup
        End Get
        Set(ByVal Value As EnhancedTextbox)
            otfGroup = Value
            ' Validated fires after the textbox loses focus and passes validation, so combo and
            ' text field follow the group then, not on every keystroke.
            AddHandler tfGroup.Validated, AddressOf GroupChangeTextComboGroup
        End Set
    End Property

#End Region

    Public Property oParameterObject As clsOneMCDParameterSet
        Get
            Return _oParameterObject
        End Get
        Set(ByVal value As clsOneMCDParameterSet)
            _oParameterObject = value
        End Set
    End Property

    ''' <summary>
    ''' This property is essential in order to decide, whether an
    ''' event should be displayed in the group Parameter or in
    ''' the separate Parameters. If you want the gropup Parameter
    ''' event to be displayed set this to true.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property bMotherParameter As Boolean
        Get
            Return _bMotherParameter
        End Get
        Set(ByVal value As Boolean)
            _bMotherParameter = value
        End Set
    End Property

#End Region

#Region "Private methods"

    Private Sub changeIndex(sender As Object, evt As EventArgs)
        If bShowComboBox Then
            RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
        Else
            RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
        End If

        ' With no selection, SelectedItem is Nothing and converts to an empty element, so 0 is
        ' written. The text-field handler is detached above so ChangeTextComboBox does not
        ' re-select the combo from this write.
        oTextFieldControl.Text = CType(oComboBox.SelectedItem, LOGICdriveParameter.sComboBoxElement).iValue

        If sDependentFunction IsNot Nothing AndAlso oParameterObject IsNot Nothing Then
            sDependentFunction(ID, oParameterObject)
        End If

        ' The chosen value is merged into the group only when the parameter is both a combo and
        ' part of a group.
        If bShowComboBox And bShowGroupElement Then
            CalcGroup(CType(oComboBox.SelectedItem, LOGICdriveParameter.sComboBoxElement).iValue)
        End If

        If bShowComboBox Then
            AddHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
        Else
            AddHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
        End If

    End Sub

    ''' <summary>
    ''' this function calculates the value given by the 
    ''' combobox and inserts it into the apropriate bits of the group.
    ''' </summary>
    ''' <param name="iValue">the number that is written to the HW </param>
    ''' <remarks>only works if GroupType is define as InverseOr</remarks>
    Private Sub CalcGroup(ByVal iValue As Integer)

        'erst bitnummer rausfinden, indem nur positionen geändert werden dürfen die zugelassen sind
        RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText

        Dim iNewGroupValue As Integer

        Dim iTempBitmask As UInteger = 0
        ' Builds a keep-mask over the seven low hex digits. A digit becomes F when it lies outside
        ' this parameter's digits, which start at digit iBitSignificance / 4 and run DataSize
        ' digits long, and 0 when it lies inside. Example: iBitSignificance 8 and DataSize 2 give
        ' &HFFF00FF. The top digit (bits 28 to 31) is always 0, so it is always cleared.
        For i As Integer = 6 To 0 Step -1
            iTempBitmask = iTempBitmask << 4
            If Not (iBitSignificance / 4 <= i) OrElse Not (i <= iBitSignificance / 4 + (DataSize - 1)) Then
                iTempBitmask = iTempBitmask + 15 '15 = 1111
            End If
        Next

        ' Clears this parameter's digits and ORs in the new value at its bit offset. Example with
        ' the mask above: group &H1234567 and iValue &HAB give &H123AB67. CUInt throws if the
        ' group text is empty or not numeric.
        iNewGroupValue = CInt(CUInt(tfGroup.Text) And iTempBitmask) Or (iValue << iBitSignificance)

        ' ChangeText was detached from tfGroup at the start of CalcGroup, so this write does not
        ' feed back into re-deriving this parameter.
        tfGroup.Text = iNewGroupValue

        AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText

    End Sub

    Private Sub GroupChangeTextComboGroup(oTB As Object, bExceededDataDefinition As EventArgs)
        Dim sNewValue As String = tfGroup.Text

        If bShowGroupElement = True AndAlso bShowComboBox = False Then
            'Avoiding WRITE ACCESS conficts wit the GROUP PARAMETER

            '--------textfield/ valueCheckbox
            If tfGroup.Text.Length <> 0 Then

                Dim iValue As Integer = CInt(sNewValue)
                Try
                    RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                    If (iValue And CInt(2 ^ ShowValueCheckBox.iBit)) Then
                        ShowValueCheckBox.cbValueCheckBox.Checked = True
                    Else
                        ShowValueCheckBox.cbValueCheckBox.Checked = False
                    End If
                Finally
                    AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                End Try
            End If
        ElseIf sNewValue.Length <> 0 Then
            Dim sGroupHex As String
            sGroupHex = Hex(CInt(sNewValue))
            ' Leading zeros, as in ChangeText, make digits above the group's highest non-zero digit
            ' read as 0; for example, group 5 with iBitSignificance 4 becomes "05".
            While sGroupHex.Length < (CInt(iBitSignificance / 4) + DataSize)
                sGroupHex = sGroupHex.Insert(0, "0")
            End While
            If sGroupHex.Length >= (CInt(iBitSignificance / 4) + DataSize) Then
                ' Hex writes no leading zeros. Reversing puts the least significant digit at index
                ' 0, so Substring counts this parameter's digits from the low end, and the second
                ' StrReverse restores their order. Example: &H123AB67 with iBitSignificance 8 and
                ' DataSize 2 gives "76BA321", then "BA", then "AB", which is 171.
                sGroupHex = StrReverse(sGroupHex)
                Dim iParameter As Integer = Convert.ToUInt32(StrReverse(sGroupHex.Substring(iBitSignificance / 4, DataSize)), 16)
                Dim sComboBoxElement As New sComboBoxElement
                Try
                    ' Combo and text-field handlers are detached while both controls are written,
                    ' so this update does not re-enter changeIndex, ChangeTextComboBox or
                    ' ChangeText. RemoveHandler matches on target and method, so a fresh AddressOf
                    ' still removes the attached delegate. Removing one that is not attached does
                    ' nothing.
                    RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                    If bShowComboBox Then
                        RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                    Else
                        RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                    End If

                    ' Remembers the last entry flagged bTextfieldNeeded as the fallback for when
                    ' no entry's iValue equals the extracted value. In that case the raw number is
                    ' still written to the text field. Return inside the Try still runs the
                    ' Finally, so handlers come back on both paths.
                    For Each oComboBoxElement In aShowComboBox
                        If oComboBoxElement.bTextfieldNeeded Then
                            sComboBoxElement = oComboBoxElement
                        End If
                        If oComboBoxElement.iValue = iParameter Then
                            oComboBox.SelectedItem = oComboBoxElement
                            oTextFieldControl.Text = oComboBoxElement.iValue
                            Return
                        End If
                    Next
                    oComboBox.SelectedItem = sComboBoxElement
                    oTextFieldControl.Text = iParameter
                Finally
                    ' AddHandler attaches changeIndex here even if it was never attached before,
                    ' so after this runs once the combo is wired regardless of what the ComboBox
                    ' setter did.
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


    Private Sub ChangeTextComboBox(ByVal oTB As Object, ByVal e As EventArgs)
        Dim iValue As sComboBoxElement
        Dim sComboBoxElement As New sComboBoxElement
        Try
            RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex

            For Each iValue In aShowComboBox
                ' Empty text matches no entry. The combo then gets a blank element, the dependent
                ' function still runs, and the length check below leaves the group unchanged.
                If Not oTextFieldControl.Text.Equals("") Then
                    If ComboBox IsNot Nothing Then
                        If iValue.bTextfieldNeeded Then
                            sComboBoxElement = iValue
                        End If
                        If iValue.iValue = CInt(oTextFieldControl.Text) Then
                            ComboBox.SelectedItem = iValue
                            If sDependentFunction IsNot Nothing AndAlso oParameterObject IsNot Nothing Then
                                sDependentFunction(ID, oParameterObject)
                            End If
                            If bShowGroupElement AndAlso bShowComboBox Then
                                CalcGroup(iValue.iValue)
                            End If
                            Exit Sub
                        End If
                    End If

                End If
            Next

            ComboBox.SelectedItem = sComboBoxElement

            If sDependentFunction IsNot Nothing AndAlso oParameterObject IsNot Nothing Then
                sDependentFunction(ID, oParameterObject)
            End If

            If bShowGroupElement AndAlso bShowComboBox Then
                If TextFieldControl.Text.Length < 1 Then Exit Sub

                CalcGroup(CInt(TextFieldControl.Text))

            End If
        Finally
            AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
        End Try

    End Sub

    Private Sub ChangeText(ByVal oTB As Object, ByVal sNewValue As String, bExceededDataDefinition As Boolean)

        ' Three modes: a group bit without a combo; a combo without a group; otherwise (both or
        ' neither) this parameter's digits are read out of the group value passed in sNewValue.
        If bShowGroupElement = True AndAlso bShowComboBox = False Then
            'Avoiding WRITE ACCESS conficts wit the GROUP PARAMETER

            '--------textfield/ valueCheckbox
            If sNewValue.Length <> 0 Then

                Dim iValue As Integer = CInt(sNewValue)
                Try
                    RemoveHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                    ' Tests bit iBit of the group value, and a non-zero result counts as True.
                    ' Example: iBit 3 and group 12 (1100) give 12 And 8 = 8, so the box is
                    ' checked. CheckedChanged is detached so setting Checked does not run
                    ' ChangeChecked and rewrite the group.
                    If (iValue And CInt(2 ^ ShowValueCheckBox.iBit)) Then
                        ShowValueCheckBox.cbValueCheckBox.Checked = True
                        ' In this mode the parameter is a single bit, so its text field only shows
                        ' "1" or "0".
                        oTextFieldControl.Text = "1"
                    Else
                        ShowValueCheckBox.cbValueCheckBox.Checked = False
                        oTextFieldControl.Text = "0"
                    End If
                Finally
                    AddHandler ShowValueCheckBox.cbValueCheckBox.CheckedChanged, AddressOf ChangeChecked
                End Try
            End If

        ElseIf bShowComboBox = True And bShowGroupElement = False Then
            'Avoiding WRITE ACCESS conflicts with the GROUPPARAMETER

            ' avoiding a CALLBACK as the result of setting the oCbx() value
            Dim iValue As sComboBoxElement
            Dim sComboBoxElement As New sComboBoxElement
            ' -1 means no number was read. The Finally merges into the group only when a number
            ' was parsed, so a typed -1 is never merged. Exit Sub inside the Try still reaches the
            ' Finally, so a matched value is merged as well.
            Dim iParameter As Integer = -1
            Try
                RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex

                If tfGroup IsNot Nothing Then
                    RemoveHandler tfGroup.EventValidUserInput, AddressOf ChangeText
                End If

                If bShowComboBox Then
                    For Each iValue In aShowComboBox
                        If Not sNewValue.Equals("") Then
                            If ComboBox IsNot Nothing Then
                                If iValue.bTextfieldNeeded Then
                                    sComboBoxElement = iValue
                                End If
                                ' CInt throws on non-numeric text and nothing here catches it; the
                                ' Finally still restores the handlers.
                                iParameter = CInt(sNewValue)
                                If iValue.iValue = iParameter Then
                                    ComboBox.SelectedItem = iValue
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                    oComboBox.SelectedItem = sComboBoxElement
                End If
            Finally
                If iParameter <> -1 And (tfGroup IsNot Nothing) Then
                    CalcGroup(iParameter)
                End If
                If tfGroup IsNot Nothing Then
                    AddHandler tfGroup.EventValidUserInput, AddressOf ChangeText
                End If
                AddHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
            End Try

        ElseIf sNewValue.Length <> 0 Then
            'Change LBL value
            Dim sGroupHex As String
            sGroupHex = Hex(CInt(sNewValue))
            ' Leading zeros make digits above the group's highest non-zero digit read as 0.
            ' Example: group 5 with iBitSignificance 4 and DataSize 1 becomes "05", so the
            ' parameter reads 0. After this loop the length check below always passes.
            While sGroupHex.Length < (CInt(iBitSignificance / 4) + DataSize)
                sGroupHex = sGroupHex.Insert(0, "0")
            End While
            If sGroupHex.Length >= (CInt(iBitSignificance / 4) + DataSize) Then
                sGroupHex = StrReverse(sGroupHex)
                Dim iParameter As Integer = Convert.ToUInt32(StrReverse(sGroupHex.Substring(iBitSignificance / 4, DataSize)), 16)
                Dim sComboBoxElement As New sComboBoxElement
                Try
                    RemoveHandler ComboBox.SelectedIndexChanged, AddressOf changeIndex
                    If bShowComboBox Then
                        RemoveHandler oTextFieldControl.TextChanged, AddressOf ChangeTextComboBox
                    Else
                        RemoveHandler oTextFieldControl.EventValidUserInput, AddressOf ChangeText
                    End If

                    For Each oComboBoxElement In aShowComboBox
                        If oComboBoxElement.bTextfieldNeeded Then
                            sComboBoxElement = oComboBoxElement
                        End If
                        If oComboBoxElement.iValue = iParameter Then
                            oComboBox.SelectedItem = oComboBoxElement
                            oTextFieldControl.Text = oComboBoxElement.iValue
                            Exit Sub
                        End If
                    Next
                    oComboBox.SelectedItem = sComboBoxElement
                    oTextFieldControl.Text = iParameter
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

    Private Sub ChangeChecked(ByVal sender As Object, ByVal e As EventArgs)
        Dim iValue As Integer = 0

        Try
            RemoveHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText

            If ShowValueCheckBox.cbValueCheckBox.Checked = True Then
                ' Uses ShowValueCheckBox.tfGroup, whereas CalcGroup, GroupChangeTextComboGroup and
                ' ChangeTextfield use the tfGroup property. These are separate references.
                iValue = CInt(ShowValueCheckBox.tfGroup.Text) Or CInt(2 ^ ShowValueCheckBox.iBit)

                oTextFieldControl.Text = "1"
            Else
                ' Xor flips the bit rather than clearing it: group 13 with iBit 2 gives 9, but
                ' group 9 gives 13. Unchecking clears the bit only while the group text still has
                ' it set.
                iValue = CInt(ShowValueCheckBox.tfGroup.Text) Xor CInt(2 ^ ShowValueCheckBox.iBit)

                oTextFieldControl.Text = "0"

            End If
            ShowValueCheckBox.tfGroup.Text = iValue
        Finally
            AddHandler ShowValueCheckBox.tfGroup.EventValidUserInput, AddressOf ChangeText
        End Try
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' auxiliary function for when translation happens
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ChangeTextfield()
        ' Re-runs the sync from the current text. When tfGroup is set, the parameter is re-derived
        ' from the group value instead of its own field.
        If tfGroup Is Nothing Then
            ChangeText(Me, TextFieldControl.Text, True)
        Else
            ChangeText(Me, tfGroup.Text, True)
        End If
    End Sub

#End Region

End Class
End Namespace
