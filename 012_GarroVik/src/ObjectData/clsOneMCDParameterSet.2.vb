' Holds one editable set of drive parameters as a list of LOGICdriveParameter entries and lays
' them out as WinForms controls on two panels. The list is built from Adaptive or Factory
' definitions filtered by version. The constructor picks the definition by kind and system type,
' takes the data size, header size and write-protection flag from it, and fills the list; DrawMe
' then puts the header entries on the head panel and the rest on the parameter panel.
' ParseDataToAByteArray and ParseDataOutOfAByteArray move values between the controls and a byte
' image, walking the list in order, with ConvertAllToArray and ConvertAllToString encoding each
' item and a CRC16 filling the Factory CRC entries. The override check box and the special-mode
' flags are read only while drawing, so a change to them shows only after a full redraw.
Imports Garrovik.Communication.Communication
Imports Garrovik.SRG
Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging
Imports Garrovik.UserControls

Namespace ObjectData
''' <summary>
''' The list order is the byte order of the parameter image: header entries come first, then the
''' parameters, and group children sit right after their mother entry. Drawing, parsing and the
''' header fill methods all rely on this order.
''' </summary>
Public Class clsOneMCDParameterSet
    Inherits List(Of LOGICdriveParameter)

    ''' <summary>
    ''' Written as the first value of the Factory header by GenerateFactoryHeader.
    ''' </summary>
    Private Const C_MAGICNUMBER_LOGICDRIVE As Integer = 47806

    Private btoUpload As Button
    Private btoDownload As Button
    Private paParameterPanel As Panel
    Private paHeadPanel As Panel

    Private cbOverwriteProtection As CheckBox

    Private elLabel As UserControls.EnhancedLabel
    Private oListmember As LOGICdriveParameter
    ''' <summary>
    ''' Selects the Adaptive or Factory path in the constructor, in drawing, in CRC handling and in
    ''' the headline texts; any other value leaves the list empty and draws nothing.
    ''' </summary>
    Private eKind As EnumParameterKind = EnumParameterKind.Undefined

    ''' <summary>
    ''' Delegates supplied by the caller; the Upload and Download buttons forward their clicks to
    ''' them.
    ''' </summary>
    Private sUpload As MotherParameterSet.sUpload
    Private sDownload As MotherParameterSet.sDownload

    Private vVersion As Version

    ''' <summary>
    ''' Definition tables keyed by device or platform; only the entry for the current system type is
    ''' read.
    ''' </summary>
    Private dParameterListAdaptive As Dictionary(Of EnumDevice, MotherParameterSet)
    Private dParameterListFactory As Dictionary(Of EnumFWPlatformType, MotherParameterSet)

    Private sSystemTypeAdaptive As EnumDevice
    Private sSystemTypeFactory As EnumFWPlatformType

    Private enParameterMode As EnumParameterMode
    Private eLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.English

    ''' <summary>
    ''' Compared numerically with each parameter's Eligibility in DrawParameter to decide whether a
    ''' row is shown, and at value 3 whether it is locked.
    ''' </summary>
    Private iSafe As Integer
    Private inDataSize As Integer
    Private inHeadSize As Integer
    ''' <summary>
    ''' Set by SetSpecialModeActive; it unlocks rows, shows the upload and download buttons and
    ''' widens the visibility rules for check boxes, but only on the next draw.
    ''' </summary>
    Private bSpezialModeParameterize As Boolean = False
    Private bOfflineMode As Boolean = False
    ''' <summary>
    ''' Taken from the definition's isWriteProtectionNeeded; when True, DrawHeadLine adds the
    ''' override check box.
    ''' </summary>
    Private bWriteProdectionIgnor As Boolean = False

    ''' <summary>
    ''' Maps each entry's ID to the entry. It is rebuilt after each list generation and each parse,
    ''' and is left unchanged when IDs collide.
    ''' </summary>
    Private dictParameterReference As New Dictionary(Of Integer, LOGICdriveParameter)

    Private sIgnoreWriteProtectionToolTipText As String = ""
    Private sWriteProtectedToolTipText As String = ""

    Private oUploadImage As Image = Nothing
    Private oDownloadImage As Image = Nothing

    ''' <summary>
    ''' Shared by all "!" warning labels; DrawParameter clears it before each redraw so tips for
    ''' discarded labels do not pile up.
    ''' </summary>
    Private oWarningToolTip As New ToolTip()

    Public Sub New(iSafe As Integer,
                   eKind As EnumParameterKind,
                   eLanguage As clsCultureSettings.enLanguage,
                   upload As MotherParameterSet.sUpload,
                   download As MotherParameterSet.sDownload,
                   vVersion As Version,
                   ParameterListAdaptive As Dictionary(Of EnumDevice, MotherParameterSet),
                   ParameterListFactory As Dictionary(Of EnumFWPlatformType, MotherParameterSet),
                   sSystemTypeAdaptive As EnumDevice,
                   sSystemTypeFactory As EnumFWPlatformType,
                   enParameterMode As EnumParameterMode,
                   oUploadImage As Image,
                   oDownloadImage As Image,
                   sIgnoreWriteProtectionToolTipText As String,
                   sWriteProtectedToolTipText As String)


        ' Only stores the values and builds the list; no controls are put on a panel until DrawMe
        ' is called.
        Me.sUpload = upload
        Me.sDownload = download

        Me.iSafe = iSafe
        Me.eKind = eKind
        Me.eLanguage = eLanguage
        Me.vVersion = vVersion
        Me.ParameterListAdaptive = ParameterListAdaptive
        Me.ParameterListFactory = ParameterListFactory
        Me.sSystemTypeAdaptive = sSystemTypeAdaptive
        Me.sSystemTypeFactory = sSystemTypeFactory
        Me.enParameterMode = enParameterMode

        Me.sIgnoreWriteProtectionToolTipText = sIgnoreWriteProtectionToolTipText
        Me.sWriteProtectedToolTipText = sWriteProtectedToolTipText
        Me.oUploadImage = oUploadImage
        Me.oDownloadImage = oDownloadImage

        ' The dictionary lookup throws KeyNotFoundException if the system type has no definition.
        ' Sizes must be set before the list is generated, because ParseDataToAByteArray sizes its
        ' array from iDataSize.
        If eKind = EnumParameterKind.Adaptive Then
            Me.iDataSize = ParameterListAdaptive(sSystemTypeAdaptive).generateParameterSize(vVersion)
            Me.iHeadSize = ParameterListAdaptive(sSystemTypeAdaptive).generateHeadSize()

            Me.bWriteProdectionIgnor = ParameterListAdaptive(sSystemTypeAdaptive).isWriteProtectionNeeded(vVersion)

            ' False here means the list is built from definition defaults; the list is still empty
            ' at this point, so nothing is carried over.
            Me.GenerateParameterAdaptive(False)
        ElseIf eKind = EnumParameterKind.Factory Then
            Me.iDataSize = ParameterListFactory(sSystemTypeFactory).generateParameterSize(vVersion)
            Me.iHeadSize = ParameterListFactory(sSystemTypeFactory).generateHeadSize()

            Me.bWriteProdectionIgnor = ParameterListFactory(sSystemTypeFactory).isWriteProtectionNeeded(vVersion)

            Call GenerateParameterFactory(False)
        End If
    End Sub

    ''' <summary>
    ''' Stores the panels for later redraws, which the override check box handler needs. The Factory
    ''' offset of 150 places the header rows below the "Factory Header" label drawn at y = 150.
    ''' </summary>
    Public Sub DrawMe(ByRef paParameterPanel As Panel, ByRef paHeadPanel As Panel)
        Me.paParameterPanel = paParameterPanel
        Me.paHeadPanel = paHeadPanel

        If Me.eKind = EnumParameterKind.Adaptive Then
            Me.DrawHeadLine()

            Me.DrawParameter()
        ElseIf Me.eKind = EnumParameterKind.Factory Then
            Me.DrawHeadLine()

            Me.DrawParameter(150)
        End If
    End Sub

    ''' <summary>
    ''' Only stores the flags; they must be set before DrawMe, or a redraw must follow, for the
    ''' layout to reflect them.
    ''' </summary>
    Public Sub SetSpecialModeActive(bSingelSlaveParameterize As Boolean, Optional bOfflineMode As Boolean = False)
        Me.bSpezialModeParameterize = bSingelSlaveParameterize
        Me.bOfflineMode = bOfflineMode
    End Sub

    ''' <summary>
    ''' Requires at least four entries at the start of the list. It writes the version major and
    ''' minor, the total data size and a zero into the first four text boxes.
    ''' </summary>
    Public Sub GenerateAdaptiveHeader()
        Me.Item(0).TextFieldControl.Text = Me.vVersion.Major
        Me.Item(1).TextFieldControl.Text = Me.vVersion.Minor
        Me.Item(2).TextFieldControl.Text = Me.iDataSize
        Me.Item(3).TextFieldControl.Text = "0"
    End Sub

    ''' <summary>
    ''' Requires at least thirteen header entries. Two fields are derived from the sizes: with
    ''' iDataSize 100 and iHeadSize 20, entry 1 becomes 98 and entry 9 becomes 100 - 20 - 2 = 78.
    ''' </summary>
    Public Sub GenerateFactoryHeader()
        Me.Item(0).TextFieldControl.Text = C_MAGICNUMBER_LOGICDRIVE
        Me.Item(1).TextFieldControl.Text = Me.iDataSize - 2
        Me.Item(2).TextFieldControl.Text = "0"
        Me.Item(3).TextFieldControl.Text = "255"
        Me.Item(4).TextFieldControl.Text = Me.vVersion.Major
        Me.Item(5).TextFieldControl.Text = Me.vVersion.Minor
        Me.Item(6).TextFieldControl.Text = "0"
        Me.Item(7).TextFieldControl.Text = "0"
        Me.Item(8).TextFieldControl.Text = Me.iHeadSize
        Me.Item(9).TextFieldControl.Text = Me.iDataSize - Me.iHeadSize - 2
        Me.Item(10).TextFieldControl.Text = "0"
        Me.Item(11).TextFieldControl.Text = "0"
        Me.Item(12).TextFieldControl.Text = "0"
    End Sub

    ''' <summary>
    ''' Showing a check box is limited to entries that are unprotected, or to all entries when
    ''' special mode is on or the override box is checked. Hiding applies to every entry that has a
    ''' check box. The bShowChosenCheckBox flag is stored either way, so the next DrawParamaterLine
    ''' applies the same choice.
    ''' </summary>
    Public Sub setChosenCheckBoxVisible(ByVal bVisible As Boolean)
        For Each value As LOGICdriveParameter In Me
            value.bShowChosenCheckBox = bVisible

            If bVisible Then
                If Not value.ChosenCheckBox Is Nothing AndAlso ((value.WriteProtectionEnum = EnumWriteProtection.No) Or Me.bSpezialModeParameterize Or Me.bOverride) Then
                    value.ChosenCheckBox.Visible = bVisible
                End If
            Else
                If Not value.ChosenCheckBox Is Nothing Then
                    value.ChosenCheckBox.Visible = bVisible
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the value into every entry with a matching hardware ID, not just the first one; group
    ''' children can share IDs with other entries.
    ''' </summary>
    Public Sub setParameterOverID(ByVal iHardwareID As Integer, ByVal iValue As String)
        For Each value As LOGICdriveParameter In Me
            If iHardwareID = value.iHardwareID Then
                value.TextFieldControl.Text = iValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first match only; if none matches, oPara keeps whatever the caller passed in.
    ''' </summary>
    Public Sub getParameterOverID(iHardwareID As Integer, ByRef oPara As LOGICdriveParameter)
        For Each value As LOGICdriveParameter In Me
            If value.iHardwareID = iHardwareID Then
                oPara = value
                Exit Sub
            End If
        Next
    End Sub

    Public Property ParameterListAdaptive As Dictionary(Of EnumDevice, MotherParameterSet)
        Get
            Return dParameterListAdaptive
        End Get
        Set(value As Dictionary(Of EnumDevice, MotherParameterSet))
            dParameterListAdaptive = value
        End Set
    End Property

    Public Property ParameterListFactory As Dictionary(Of EnumFWPlatformType, MotherParameterSet)
        Get
            Return dParameterListFactory
        End Get
        Set(value As Dictionary(Of EnumFWPlatformType, MotherParameterSet))
            dParameterListFactory = value
        End Set
    End Property

    Public Property SystemTypeAdaptive As EnumDevice
        Get
            Return sSystemTypeAdaptive
        End Get
        Set(value As EnumDevice)
            sSystemTypeAdaptive = value
        End Set
    End Property

    Public Property SystemTypeFactory As EnumFWPlatformType
        Get
            Return sSystemTypeFactory
        End Get
        Set(value As EnumFWPlatformType)
            sSystemTypeFactory = value
        End Set
    End Property

    Public Property ParameterMode As EnumParameterMode
        Get
            Return enParameterMode
        End Get
        Set(value As EnumParameterMode)
            enParameterMode = value
        End Set
    End Property

    ''' <summary>
    ''' Get the dictionary of parameter id vs. parameter
    ''' </summary>
    Public Property ParameterReference As Dictionary(Of Integer, LOGICdriveParameter)
        Get
            Return dictParameterReference
        End Get
        Set(value As Dictionary(Of Integer, LOGICdriveParameter))
            dictParameterReference = value
        End Set
    End Property

    Public Property ParameterKind As EnumParameterKind
        Get
            Return eKind
        End Get
        Set(value As EnumParameterKind)
            eKind = value
        End Set
    End Property

    Public Property sVersion As Version
        Get
            Return Me.vVersion
        End Get
        Set(value As Version)
            Me.vVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Total byte length of the parameter image for the current version; it is read when the arrays
    ''' are sized and when the header fields are filled.
    ''' </summary>
    Public Property iDataSize As Integer
        Get
            Return inDataSize
        End Get
        Set(value As Integer)
            inDataSize = value
        End Set
    End Property

    ''' <summary>
    ''' Byte length of the header part; DrawParameter treats list entries as header until their
    ''' DataSize values add up to this number.
    ''' </summary>
    Public Property iHeadSize As Integer
        Get
            Return inHeadSize
        End Get
        Set(value As Integer)
            inHeadSize = value
        End Set
    End Property

    ''' <summary>
    ''' False whenever the check box was never created, which happens when the definition does not
    ''' need write protection or DrawMe has not run yet.
    ''' </summary>
    Public Property bOverride As Boolean
        Get
            If cbOverwriteProtection Is Nothing Then
                Return False
            Else
                Return cbOverwriteProtection.Checked
            End If
        End Get
        Set(ByVal bValue As Boolean)
            If Not cbOverwriteProtection Is Nothing Then
                cbOverwriteProtection.Checked = bValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes the button click straight on to the delegate supplied in the constructor.
    ''' </summary>
    Private Sub Upload_Click(sender As Object, e As EventArgs)
        Me.sUpload.Invoke(sender, e)
    End Sub

    Private Sub Download_Click(sender As Object, e As EventArgs)
        Me.sDownload.Invoke(sender, e)
    End Sub


    Private Sub paParameterPanel_Click(sender As Object, e As EventArgs)
        paParameterPanel.Focus()
    End Sub


    Private Sub paHeadPanel_Click(sender As Object, e As EventArgs)
        paHeadPanel.Focus()
    End Sub

    ''' <summary>
    ''' Protected text boxes and chosen check boxes get their enabled state and visibility only
    ''' while drawing, so toggling the override rebuilds both panels. DrawHeadLine reuses this same
    ''' check box object, which keeps this handler attached only once.
    ''' </summary>
    Private Sub cbOverwriteprotection_CheckChanged(sender As Object, e As EventArgs)

        Dim _bChecked As Boolean = cbOverwriteProtection.Checked

        If _bChecked Then
            cbOverwriteProtection.BackColor = System.Drawing.Color.Red
            cbOverwriteProtection.ForeColor = System.Drawing.Color.Black
        Else
            cbOverwriteProtection.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
            cbOverwriteProtection.ForeColor = System.Drawing.Color.Black
        End If

        ' Layout is suspended so that clearing and re-adding every control does not relayout the
        ' panel for each control.
        paParameterPanel.SuspendLayout()

        If Me.eKind = EnumParameterKind.Adaptive Then
            Me.paParameterPanel.Controls.Clear()
            Me.paHeadPanel.Controls.Clear()

            Me.DrawHeadLine()

            Me.DrawParameter()
        ElseIf Me.eKind = EnumParameterKind.Factory Then
            Me.paParameterPanel.Controls.Clear()
            Me.paHeadPanel.Controls.Clear()

            Me.DrawHeadLine()

            Me.DrawParameter(150)
        End If

        paParameterPanel.ResumeLayout(True)

    End Sub

    ''' <summary>
    ''' With bDiscardParmeter False, the current values are serialized first and replayed into the
    ''' rebuilt list; with True, the rebuilt list keeps its definition defaults.
    ''' </summary>
    Public Sub GenerateParameterAdaptive(ByVal bDiscardParmeter As Boolean)
        Me.CreatNewListMember(Me.ParameterListAdaptive(Me.sSystemTypeAdaptive).liParameterSet, bDiscardParmeter)
    End Sub

    Public Sub GenerateParameterFactory(ByVal bDiscardParmeter As Boolean)
        Me.CreatNewListMember(Me.ParameterListFactory(Me.sSystemTypeFactory).liParameterSet, bDiscardParmeter)
    End Sub

    ''' <summary>
    ''' Builds a fresh list from the definitions. Each definition becomes either one plain entry, or
    ''' a group mother entry followed by one entry per child. The mother entry holds the stored
    ''' value; the children only present parts of it.
    ''' </summary>
    Private Sub CreatNewListMember(liParameterSet As List(Of MotherParameterSet.sParameterSet), bDiscardParmeter As Boolean)
        ' Starts with one element so that the discard path still reaches
        ' BuildParameterReferenceDictionary. The non-discard path replaces it with the serialized
        ' values.
        Dim aArray(0) As Byte
        Dim iMaxComboBoxLength As Integer = 0
        Dim cbShowChosenCheckBox As CheckBox
        Dim tfGroupMaster As EnhancedTextbox

        ' Serialization must happen before Clear, because it reads the current entries' text
        ' boxes. From the constructor the list is still empty, so the array comes back with length
        ' 0 and no replay happens.
        If Not bDiscardParmeter Then Call ParseDataToAByteArray(aArray)

        Me.Clear()

        For Each value As MotherParameterSet.sParameterSet In liParameterSet

            ' Keeps definitions with the same major version and a version not above the current
            ' one, plus header definitions. For example, with current 2.3, a 2.1 entry is kept,
            ' while 2.4 and 1.0 entries are skipped.
            If (value.vVersion.Major = vVersion.Major And value.vVersion <= vVersion) Or (value.vVersion = MotherParameterSet.C_HEADER_VERSION) Then
                ' A group ID other than -1 marks a mother entry with children; -1 marks a plain
                ' parameter.
                If Not value.iGroupID = -1 Then
                    ' GroupElementRessource:     
                    Dim chCheckBox As New CheckBox()

                    ' The mother gets no TextControl label, so DrawParameter skips drawing it. Its
                    ' text box still carries the group's value into and out of the byte image.
                    oListmember = New LOGICdriveParameter
                    oListmember.ChosenCheckBox = New CheckBox()
                    oListmember.bShowChosenCheckBox = False
                    oListmember.enGroupType = value.enGroupType
                    oListmember.bMotherParameter = True

                    oListmember.Verify = value.enumVerify
                    oListmember.ID = value.iVerifyID
                    oListmember.DataSize = value.enumDataSize
                    oListmember.iHardwareID = value.iHardwareID
                    oListmember.ParameterTypEnum = value.enumParameterType

                    cbShowChosenCheckBox = oListmember.ChosenCheckBox
                    oListmember.bShowGroupElement = False
                    oListmember.WriteProtectionEnum = value.enumWriteProtection

                    oListmember.TextFieldControl = New Garrovik.UserControls.EnhancedTextbox
                    oListmember.TextFieldControl._InputDataType = value.eType

                    ' A convert function is called with False to turn raw limits and defaults into
                    ' display units, shown with 3 decimals. The default is then clamped: min 0,
                    ' max 100 and default 150 give 100.
                    If Not value.sConvertFunction Is Nothing Then
                        oListmember.TextFieldControl._NumericPrecision = 3
                        Dim _dValue As Double = value.iDefaultValue

                        oListmember.TextFieldControl._MaxValue = value.sConvertFunction.Invoke(value.iMax, False)
                        oListmember.TextFieldControl._MinValue = value.sConvertFunction.Invoke(value.iMin, False)

                        _dValue = value.sConvertFunction.Invoke(value.iDefaultValue, False)
                        oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, _dValue), oListmember.TextFieldControl._MaxValue).ToString
                    Else
                        oListmember.TextFieldControl._MaxValue = value.iMax
                        oListmember.TextFieldControl._MinValue = value.iMin
                        oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, value.iDefaultValue), oListmember.TextFieldControl._MaxValue)
                    End If

                    ' Kept so every child created below can be linked to the mother's text box
                    ' through tfGroup.
                    tfGroupMaster = oListmember.TextFieldControl

                    Me.Add(oListmember)

                    ' Children get bShowGroupElement True, so the byte parse and serialize methods
                    ' skip them and only call ChangeTextfield on them.
                    For i As Integer = 0 To value.liParameterChildren.Count - 1
                        oListmember = New LOGICdriveParameter
                        oListmember.TextControl = New Label
                        oListmember.Eligibility = value.liParameterChildren(i).enEligibility

                        oListmember.DataSize = value.liParameterChildren(i).enumDataSize
                        oListmember.ParameterTypEnum = value.liParameterChildren(i).enumParameterType
                        oListmember.Verify = value.liParameterChildren(i).enumVerify
                        ' Children inherit the mother's write protection, not a setting of their
                        ' own.
                        oListmember.WriteProtectionEnum = value.enumWriteProtection
                        oListmember.iHardwareID = value.liParameterChildren(i).iHardwareID

                        oListmember.bShowComboBox = value.liParameterChildren(i).bShowComboBox
                        oListmember.aShowComboBox = value.liParameterChildren(i).aShowComboBox
                        oListmember.bShowGroupElement = True

                        If 1 Then
                            If value.liParameterChildren(i).bShowComboBox Then
                                oListmember.ComboBox = New ComboBox
                                ' The drop-down width starts at the combo width less 20. It then
                                ' grows to the widest item text measured in the combo's font. For
                                ' example, items measuring 60 and 140 pixels on a 121-pixel combo
                                ' give a width of 140.
                                iMaxComboBoxLength = oListmember.ComboBox.Width - 20
                                oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                                oListmember.ComboBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes

                                For Each cbItem As LOGICdriveParameter.sComboBoxElement In value.liParameterChildren(i).aShowComboBox
                                    oListmember.ComboBox.Items.Add(cbItem)

                                    If iMaxComboBoxLength < TextRenderer.MeasureText(cbItem.sDisplayedText, oListmember.ComboBox.Font).Width Then
                                        iMaxComboBoxLength = TextRenderer.MeasureText(cbItem.sDisplayedText, oListmember.ComboBox.Font).Width
                                    End If
                                Next
                                oListmember.ComboBox.DropDownWidth = iMaxComboBoxLength
                                oListmember.iBitSignificance = value.liParameterChildren(i).iBitSignificance
                                oListmember.tfGroup = tfGroupMaster
                            Else
                                ' If eLanguage is neither German nor English, no check box element
                                ' is created here and the label text further below stays empty.
                                If eLanguage = clsCultureSettings.enLanguage.German Then
                                    oListmember.ShowValueCheckBox = New LOGICdriveParameter.sCheckBoxElement(value.liParameterChildren(i).sTextGerman, value.liParameterChildren(i).iBitSignificance, value.liParameterChildren(i).enEligibility, tfGroupMaster)
                                ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                                    oListmember.ShowValueCheckBox = New LOGICdriveParameter.sCheckBoxElement(value.liParameterChildren(i).sTextEnglish, value.liParameterChildren(i).iBitSignificance, value.liParameterChildren(i).enEligibility, tfGroupMaster)
                                End If

                                oListmember.tfGroup = tfGroupMaster
                            End If
                        End If

                        If eLanguage = clsCultureSettings.enLanguage.German Then
                            oListmember.TextControl.Text = value.liParameterChildren(i).sTextGerman
                        ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                            oListmember.TextControl.Text = value.liParameterChildren(i).sTextEnglish
                        End If

                        oListmember.TextFieldControl = New Garrovik.UserControls.EnhancedTextbox
                        oListmember.TextFieldControl._InputDataType = value.liParameterChildren(i).eType
                        oListmember.TextFieldControl._MaxValue = value.liParameterChildren(i).iMax
                        oListmember.TextFieldControl._MinValue = value.liParameterChildren(i).iMin
                        oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, value.iDefaultValue), value.iDefaultValue)

                        ' The mother's chosen check box is handed to the first child only, and the
                        ' local variable is cleared. Later children of the same group get Nothing,
                        ' so the group shows a single selection box on its first child row.
                        If Not cbShowChosenCheckBox Is Nothing Then
                            oListmember.ChosenCheckBox = cbShowChosenCheckBox
                            oListmember.bShowChosenCheckBox = False

                            cbShowChosenCheckBox = Nothing
                        Else
                            oListmember.ChosenCheckBox = Nothing
                            oListmember.bShowChosenCheckBox = False
                        End If

                        oListmember.Value = oListmember.TextFieldControl.Text
                        oListmember.Unit = value.liParameterChildren(i).sUnit
                        oListmember.ID = value.liParameterChildren(i).iVerifyID
                        oListmember.Max = value.liParameterChildren(i).iMax
                        oListmember.Min = value.liParameterChildren(i).iMin

                        oListmember.enGroupType = value.enGroupType

                        oListmember.bMotherParameter = False

                        ' The back-reference lets the dependent function reach the other entries
                        ' of this set.
                        If Not value.liParameterChildren(i).sDependentFunction Is Nothing Then
                            oListmember.sDependentFunction = value.liParameterChildren(i).sDependentFunction
                            oListmember.oParameterObject = Me
                        End If

                        Me.Add(oListmember)
                    Next
                Else
                    ' A plain entry gets every control: a label, unit and range labels, a
                    ' selection check box, an optional combo box and the value text box.
                    oListmember = New LOGICdriveParameter
                    oListmember.TextControl = New Label
                    oListmember.UnitControl = New Label
                    oListmember.BorderControl = New Label

                    oListmember.ChosenCheckBox = New CheckBox()
                    oListmember.bShowChosenCheckBox = False

                    oListmember.Eligibility = value.enEligibility
                    oListmember.DataSize = value.enumDataSize
                    oListmember.ParameterTypEnum = value.enumParameterType
                    oListmember.Verify = value.enumVerify
                    oListmember.WriteProtectionEnum = value.enumWriteProtection
                    oListmember.bShowComboBox = value.bShowComboBox
                    oListmember.aShowComboBox = value.aShowComboBox

                    If value.bShowComboBox Then
                        oListmember.ComboBox = New ComboBox
                        iMaxComboBoxLength = oListmember.ComboBox.Width - 20
                        oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        oListmember.ComboBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes

                        For Each cbItem As LOGICdriveParameter.sComboBoxElement In value.aShowComboBox
                            oListmember.ComboBox.Items.Add(cbItem)

                            If iMaxComboBoxLength < TextRenderer.MeasureText(cbItem.sDisplayedText, oListmember.ComboBox.Font).Width Then
                                iMaxComboBoxLength = TextRenderer.MeasureText(cbItem.sDisplayedText, oListmember.ComboBox.Font).Width
                            End If
                        Next
                        oListmember.ComboBox.DropDownWidth = iMaxComboBoxLength
                    End If

                    oListmember.TextFieldControl = New Garrovik.UserControls.EnhancedTextbox
                    oListmember.TextFieldControl._InputDataType = value.eType

                    ' The range label shows the converted limits when a convert function exists,
                    ' and the raw limits otherwise. For example, min 0 and max 100 without
                    ' conversion show "( 0 - 100 )".
                    If Not value.sConvertFunction Is Nothing Then
                        oListmember.TextFieldControl._NumericPrecision = 3
                        Dim _dValue As Double = value.iDefaultValue

                        oListmember.TextFieldControl._MaxValue = value.sConvertFunction.Invoke(value.iMax, False)
                        oListmember.TextFieldControl._MinValue = value.sConvertFunction.Invoke(value.iMin, False)

                        _dValue = value.sConvertFunction.Invoke(value.iDefaultValue, False)
                        oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, _dValue), oListmember.TextFieldControl._MaxValue).ToString
                        oListmember.BorderControl.Text = "( " & oListmember.TextFieldControl._MinValue.ToString & " - " & oListmember.TextFieldControl._MaxValue.ToString & " )"
                    Else
                        oListmember.TextFieldControl._MaxValue = value.iMax
                        oListmember.TextFieldControl._MinValue = value.iMin
                        oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, value.iDefaultValue), oListmember.TextFieldControl._MaxValue)
                        oListmember.BorderControl.Text = "( " & value.iMin & " - " & value.iMax & " )"
                    End If

                    If eLanguage = clsCultureSettings.enLanguage.German Then
                        oListmember.TextControl.Text = value.sTextGerman
                    ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                        oListmember.TextControl.Text = value.sTextEnglish
                    End If

                    ' Wraps a non-empty unit in brackets, such as "[mm]", and leaves an empty unit
                    ' blank.
                    oListmember.UnitControl.Text = IIf(value.sUnit <> "", "[" & value.sUnit & "]", "")
                    oListmember.sConvertFunction = value.sConvertFunction

                    oListmember.Value = oListmember.TextFieldControl.Text
                    oListmember.Unit = value.sUnit
                    oListmember.ID = value.iVerifyID
                    oListmember.Max = value.iMax
                    oListmember.Min = value.iMin
                    oListmember.iHardwareID = value.iHardwareID
                    oListmember.bShowGroupElement = False
                    ' -1 marks the entry as not addressing a bit of a group value.
                    oListmember.iBitSignificance = -1
                    oListmember.bMotherParameter = False

                    Me.Add(oListmember)
                End If
            End If
        Next

        ' If the current list of imported parameters should not be discarded...
        If Not bDiscardParmeter And aArray.Count > 0 Then
            Call ParseDataOutOfAByteArray(aArray, True)
        Else
            ' ParseDataOutOfAByteArray rebuilds the reference dictionary itself, so both branches
            ' end with a current dictionary.
            Call BuildParameterReferenceDictionary()
        End If
    End Sub

    Private Sub BuildParameterReferenceDictionary()

        Try
            ' ToDictionary throws on the first duplicate ID. The exception is logged and
            ' ParameterReference keeps its previous contents, which is the initial empty
            ' dictionary after the first build.
            ParameterReference = Me.ToDictionary(Function(value) value.ID, Function(value) value)
        Catch ex As Exception
            clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("Duplicate IDs defined for the list of parameter type: " & eKind.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Puts the shared header controls on the panels: a title label, the upload and download
    ''' buttons, the optional override check box, and a kind-specific header label.
    ''' </summary>
    Private Sub DrawHeadLine()

        '' Head-like elements to be shared between all tabular lists (no Tabular individual parameters)


        ' Add a filled rectangle to the list to display the name of the parameter kind...
        elLabel = New UserControls.EnhancedLabel
        elLabel._GradientMode = UserControls.EnhancedLabel.GradientModeEnum.Horizontal
        elLabel._BorderStyle3D = Border3DStyle.Etched
        elLabel.Size = New System.Drawing.Size(455, 30)
        elLabel.Location = New Point(137, 8)
        If eKind = EnumParameterKind.Adaptive Then
            elLabel.Text = "Adaptive"
        ElseIf eKind = EnumParameterKind.Factory Then
            elLabel.Text = "Factory"
        End If
        elLabel.TextAlign = ContentAlignment.MiddleCenter
        elLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        paParameterPanel.Controls.Add(elLabel)

        ' New buttons are created on every call; the redraw path clears the old ones from the
        ' panel first.
        btoUpload = New Windows.Forms.Button()
        btoUpload.Image = oUploadImage
        btoUpload.Size = New System.Drawing.Size(36, 36)
        btoUpload.BackColor = System.Drawing.Color.White
        btoUpload.FlatStyle = Windows.Forms.FlatStyle.Flat
        btoUpload.Location = New Point(94, 10)
        btoUpload.Text = ""
        btoUpload.UseVisualStyleBackColor = False
        paParameterPanel.Controls.Add(btoUpload)
        AddHandler btoUpload.Click, AddressOf Upload_Click

        btoDownload = New Windows.Forms.Button()
        btoDownload.Image = oDownloadImage
        btoDownload.Size = New System.Drawing.Size(36, 36)
        btoDownload.BackColor = System.Drawing.Color.White
        btoDownload.FlatStyle = Windows.Forms.FlatStyle.Flat
        btoDownload.Location = New Point(600, 10)
        btoDownload.Text = ""
        btoDownload.UseVisualStyleBackColor = False
        paParameterPanel.Controls.Add(btoDownload)
        AddHandler btoDownload.Click, AddressOf Download_Click

        '' Draw-Objects for parameters:

        btoUpload.Visible = Me.bSpezialModeParameterize And Not Me.bOfflineMode
        btoDownload.Visible = Me.bSpezialModeParameterize And Not Me.bOfflineMode
        Me.paParameterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.paParameterPanel.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        Me.paParameterPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.paParameterPanel.AutoScroll = True
        ' Removing the handler before adding it keeps exactly one click handler when the headline
        ' is drawn again.
        RemoveHandler Me.paParameterPanel.Click, AddressOf paParameterPanel_Click
        AddHandler Me.paParameterPanel.Click, AddressOf paParameterPanel_Click


        '' added for ticket 954:
        If Me.bWriteProdectionIgnor Then
            ' Created once and reused on redraws, so its checked state survives the rebuild
            ' triggered by its own CheckedChanged handler.
            If Me.cbOverwriteProtection Is Nothing Then
                Me.cbOverwriteProtection = New CheckBox()
                AddHandler Me.cbOverwriteProtection.CheckedChanged, AddressOf cbOverwriteprotection_CheckChanged
            End If

            Me.cbOverwriteProtection.Location = New Point(5, 5)
            Me.cbOverwriteProtection.AutoSize = True
            Me.cbOverwriteProtection.Padding = New Padding(3, 2, 0, 0)
            ' The check box caption comes from the text passed in as
            ' sIgnoreWriteProtectionToolTipText.
            Me.cbOverwriteProtection.Text = Me.sIgnoreWriteProtectionToolTipText
            Me.cbOverwriteProtection.Visible = Not (Me.bSpezialModeParameterize And Not Me.bOfflineMode)
            Me.paParameterPanel.Controls.Add(Me.cbOverwriteProtection)
        End If


        ' Only the Factory branch docks and styles the head panel; for Adaptive the head panel
        ' keeps the settings its owner gave it.
        If Me.eKind = EnumParameterKind.Adaptive Then

            'ADAPTIVE list: Add header elements
            elLabel = New UserControls.EnhancedLabel
            elLabel._GradientMode = Garrovik.UserControls.EnhancedLabel.GradientModeEnum.Horizontal
            elLabel._BorderStyle3D = System.Windows.Forms.Border3DStyle.Etched
            elLabel.Size = New System.Drawing.Size(455, 30)
            elLabel.Location = New System.Drawing.Point(137, 8)
            elLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            elLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
            elLabel.Text = "Adaptive Header"
            Me.paHeadPanel.Controls.Add(elLabel)
        ElseIf Me.eKind = EnumParameterKind.Factory Then

            'FACTORY list: Add header elements
            elLabel = New UserControls.EnhancedLabel
            elLabel._GradientMode = Garrovik.UserControls.EnhancedLabel.GradientModeEnum.Horizontal
            elLabel._BorderStyle3D = System.Windows.Forms.Border3DStyle.Etched
            elLabel.Size = New System.Drawing.Size(455, 30)
            elLabel.Location = New System.Drawing.Point(137, 150)
            elLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            elLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
            elLabel.Text = "Factory Header"
            Me.paHeadPanel.Controls.Add(elLabel)
            Me.paHeadPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.paHeadPanel.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
            Me.paHeadPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.paHeadPanel.AutoScroll = True
            RemoveHandler Me.paHeadPanel.Click, AddressOf paHeadPanel_Click
            AddHandler Me.paHeadPanel.Click, AddressOf paHeadPanel_Click
        End If
    End Sub

    ''' <summary>
    ''' Draws header rows on the head panel and visible parameter rows on the parameter panel, each
    ''' row 25 pixels below the previous one starting at y = 50.
    ''' </summary>
    Private Sub DrawParameter(Optional iOffset As Integer = 0)
        Dim iPosition As Integer
        Dim iAbsolutHader As Integer = 0
        Dim iTotalHead As Integer = 0
        Dim iDataCount As Integer = 0
        Dim iCount As Integer = 0

        Dim bLockIt As Boolean

        ' Clears the tips of the warning labels from a previous draw before new ones are added.
        Me.oWarningToolTip.RemoveAll()

        ' Runs at least once and walks entries from index 0, adding up their DataSize, until the
        ' sum equals iHeadSize exactly. The header definitions' sizes must therefore add up to
        ' iHeadSize. Header rows are locked unless special mode is on. With the Factory offset of
        ' 150, the third header row sits at 2 * 25 + 50 + 150 = 250.
        Do
            bLockIt = Not Me.bSpezialModeParameterize
            iPosition = (iCount * 25) + 50 + iOffset
            Call Me.DrawParamaterLine(Me.paHeadPanel, Me(iDataCount), iPosition, bLockIt)
            iCount += 1

            iTotalHead += Me(iDataCount).DataSize
            iDataCount += 1
        Loop While Not iHeadSize - iTotalHead = 0

        ' Parameters start right after the last header entry.
        iAbsolutHader = iDataCount
        iCount = 0

        For index As Integer = iAbsolutHader To Me.Count - 1
            bLockIt = False
            ' add lock logig
            If iSafe >= Me(index).Eligibility Or (Me(index).Verify = EnumVerify.OnlySingleMode And Me.ParameterMode = EnumParameterMode.SingleSlave) Or bSpezialModeParameterize Then
                ' With iSafe 3, an entry of exactly Eligibility 3 is shown but read-only, unless
                ' the single-slave or special-mode exception applies.
                If Me(index).Eligibility = iSafe And iSafe = 3 And Not (Me(index).Verify = EnumVerify.OnlySingleMode And Me.ParameterMode = EnumParameterMode.SingleSlave) And Not bSpezialModeParameterize Then
                    bLockIt = True
                End If

                If Not Me(index).TextControl Is Nothing Then    ' to filter the container elements the do not have a label component

                    ' Only drawn rows advance the position, so skipped entries leave no gaps.
                    iPosition = (iCount * 25) + 50
                    Call Me.DrawParamaterLine(Me.paParameterPanel, Me(index), iPosition, bLockIt)

                    iCount += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Places one entry's controls on the given panel at height iPosition, then sets the enabled
    ''' state and check box visibility from the lock flag, the write protection, the override and
    ''' special mode.
    ''' </summary>
    Private Sub DrawParamaterLine(ByRef pPanel As Panel, item As LOGICdriveParameter, iPosition As Integer, iLockIt As Boolean)
        Dim bTemp As Boolean = False

        item.TextControl.Location = New Point(30, iPosition)
        item.TextControl.AutoSize = True

        'COMBOBOX
        If item.bShowComboBox Then
            pPanel.Controls.Add(item.ComboBox)
            item.ComboBox.Location = New System.Drawing.Point(216, iPosition - 5)
            item.ComboBox.Size = New System.Drawing.Size(100, 20)

            pPanel.Controls.Add(item.TextFieldControl)
            item.TextFieldControl.Size = New System.Drawing.Size(50, 20)
            item.TextFieldControl.Location = New Point(330, iPosition - 5)

        ElseIf item.bShowGroupElement Then
            If item.enGroupType = MotherParameterSet.enumGroupType.CheckBox Then

                If item.ShowValueCheckBox.enEligibility = EnumUserRights.Read Or _
                    item.ShowValueCheckBox.enEligibility = EnumUserRights.ReadAndWrite Or _
                    bSpezialModeParameterize Then

                    pPanel.Controls.Add(item.ShowValueCheckBox.cbValueCheckBox)
                    item.ShowValueCheckBox.cbValueCheckBox.Size = New Size(14, 14)
                    item.ShowValueCheckBox.cbValueCheckBox.Location = New System.Drawing.Point(230, iPosition)
                End If



            ElseIf item.enGroupType = MotherParameterSet.enumGroupType.ComboBox Then

                If item.ShowValueCheckBox.enEligibility = EnumUserRights.Read Or _
                    item.ShowValueCheckBox.enEligibility = EnumUserRights.ReadAndWrite Or _
                    bSpezialModeParameterize Then

                    pPanel.Controls.Add(item.ComboBox)
                    item.ComboBox.Location = New System.Drawing.Point(216, iPosition - 5)
                    item.ComboBox.Size = New System.Drawing.Size(100, 20)

                End If

            End If


        Else
            ' TEXTBOX
            pPanel.Controls.Add(item.TextFieldControl)
            item.TextFieldControl.Location = New Point(230, iPosition - 6)
            item.TextFieldControl.Size = New System.Drawing.Size(86, 20)

            ' Integer text boxes are set to 3 decimals here as well, to match the precision used
            ' for converted entries.
            If item.TextFieldControl._InputDataType = EnhancedTextbox.enInputDataType.Integer Then
                item.TextFieldControl._NumericPrecision = 3
            End If

            ' A write-protected entry stays editable only when the override is checked or special
            ' mode is on; a locked row is never editable.
            If iLockIt Or (item.WriteProtectionEnum = EnumWriteProtection.Yes And Not Me.bOverride And Not bSpezialModeParameterize) Then
                item.TextFieldControl.Enabled = False
            Else
                item.TextFieldControl.Enabled = True
            End If
        End If

        ' Unit and range labels exist only on plain entries, so group children skip them.
        If Not item.bShowGroupElement Then
            pPanel.Controls.Add(item.BorderControl)
            item.BorderControl.Location = New Point(500, iPosition)
            item.BorderControl.AutoSize = True

            pPanel.Controls.Add(item.UnitControl)
            item.UnitControl.AutoSize = True
            item.UnitControl.Location = New Point(455, iPosition)
        End If

        pPanel.Controls.Add(item.TextControl)

        ' Entries whose WriteProtectionEnum is 0 get a red "!" right after their label. It carries
        ' the write-protected tip from the shared tooltip.
        If item.WriteProtectionEnum = 0 Then
            Dim _lblWarning As New Label
            Dim temp As ToolTip = Me.oWarningToolTip

            pPanel.Controls.Add(_lblWarning)

            _lblWarning.Text = "!"
            _lblWarning.ForeColor = Color.Red
            _lblWarning.Font = New Font(_lblWarning.Font.FontFamily, 10, FontStyle.Bold)
            _lblWarning.Location = New Point(30 + item.TextControl.Size.Width, iPosition - 3)
            _lblWarning.AutoSize = True
            temp.SetToolTip(_lblWarning, Me.sWriteProtectedToolTipText)
        End If

        ' Plain entries always have a selection check box. Among group children, only the first
        ' child holds one, because it received the mother's.
        If Not item.bShowGroupElement OrElse (Not item.ChosenCheckBox Is Nothing AndAlso item.bShowGroupElement AndAlso Not item.bMotherParameter) Then
            pPanel.Controls.Add(item.ChosenCheckBox)
            item.ChosenCheckBox.Location = New Point(5, iPosition - 5)

            ' Same check as bOverride, read directly from the field.
            If Me.cbOverwriteProtection Is Nothing Then
                bTemp = False
            Else
                bTemp = Me.cbOverwriteProtection.Checked
            End If

            ' Hidden check boxes are also unchecked, so a redraw drops selections the user can no
            ' longer see.
            If item.ParameterTypEnum = EnumParameterType.Parameter AndAlso Not iLockIt AndAlso (item.WriteProtectionEnum = EnumWriteProtection.No Or bTemp) AndAlso item.bShowChosenCheckBox Then
                item.ChosenCheckBox.Visible = True
            Else
                item.ChosenCheckBox.Visible = False
                item.ChosenCheckBox.Checked = False
            End If
        End If

        ' Forces an immediate repaint of the panel after each row.
        pPanel.Update()
    End Sub

    ''' <summary>
    ''' Fill Parameterarray (Byte) with all List-Parameters
    ''' </summary>
    ''' <param name="aArray">Pointer to the already existing byte array</param>
    ''' <remarks></remarks>
    Public Function ParseDataToAByteArray(ByRef aArray() As Byte) As Boolean
        ' The ReDim is replaced by the list result at the end, so the returned length is the sum
        ' of the serialized DataSize values rather than iDataSize. An empty list gives an empty
        ' array.
        ReDim aArray(iDataSize - 1)
        Dim iCRC16 As Integer = -1
        Dim aTempArray() As Byte

        Dim byteResultList As New List(Of Byte)
        Dim bStatus As Boolean = True

        ' Only non-group entries contribute bytes; group children are carried by their mother's
        ' value.
        For Each item As LOGICdriveParameter In Me

            If Not item.bShowGroupElement Then
                item.TextFieldControl.checkValidity()

                ' A value outside its limits clears the return flag, but serialization still
                ' continues for every entry.
                If item.TextFieldControl._ValueExceeded Then bStatus = False

                If Me.eKind = EnumParameterKind.Factory Then
                    ' A Factory CRC entry gets a CRC16 over all bytes collected so far, so an
                    ' overall CRC placed after the header CRC also covers the header CRC's bytes.
                    ' Its first DataSize bytes, in BitConverter order, are appended, and the
                    ' computed value is shown in its text box.
                    If item.ParameterTypEnum = EnumParameterType.CRC_Header Or item.ParameterTypEnum = EnumParameterType.CRC_Overall Then

                        iCRC16 = Me.Generate_CRC(byteResultList.ToArray)
                        aTempArray = BitConverter.GetBytes(iCRC16)

                        For index As Integer = 0 To item.DataSize - 1
                            byteResultList.Add(aTempArray(index))
                        Next

                        item.TextFieldControl.Text = iCRC16.ToString
                    ElseIf item.ParameterTypEnum = EnumParameterType.Header Or item.ParameterTypEnum = EnumParameterType.Parameter Then

                        aTempArray = Me.ConvertAllToArray(item)
                        For index As Integer = 0 To item.DataSize - 1
                            byteResultList.Add(aTempArray(index))
                        Next
                    End If
                Else

                    ' Adaptive sets have no CRC handling; every non-group entry is encoded as is.
                    aTempArray = Me.ConvertAllToArray(item)
                    For index As Integer = 0 To item.DataSize - 1
                        byteResultList.Add(aTempArray(index))
                    Next
                End If
            End If
        Next

        ' Because aArray is ByRef, the caller receives the new array.
        aArray = byteResultList.ToArray

        Return bStatus
    End Function


    ''' <summary>
    ''' Fill Listobject with aArray(byte)
    ''' </summary>
    ''' <param name="aArray"></param>
    ''' <remarks></remarks>
    Public Sub ParseDataOutOfAByteArray(aArray() As Byte, Optional bAllowJump As Boolean = False)
        ' iJumper is the read offset into aArray and advances by each non-group entry's DataSize.
        Dim iJumper As Integer = 0
        Dim bTemp() As Byte
        Dim bValueIsLengthToSmall As Boolean = False

        ' Re-generate parameter reference
        Call BuildParameterReferenceDictionary()

        For Each item As LOGICdriveParameter In Me

            If Not item.bShowGroupElement Then
                ReDim bTemp(item.DataSize - 1)

                For index As Integer = 0 To item.DataSize - 1
                    ' With bAllowJump, an array that ends inside an entry stops the whole parse,
                    ' and that entry and all later ones keep their values. Without it, a short
                    ' array throws IndexOutOfRangeException.
                    If bAllowJump AndAlso iJumper + index > aArray.Count - 1 Then
                        bValueIsLengthToSmall = True
                        Exit For
                    End If

                    bTemp(index) = aArray(iJumper + index)
                Next

                If bValueIsLengthToSmall Then Exit Sub

                ' The decoded string replaces the text, and the validity check then re-evaluates
                ' the limits against the new value.
                item.TextFieldControl.Text = Me.ConvertAllToString(item, bTemp)
                item.TextFieldControl.checkValidity()

                ' Combo box entries update their combo from the new text through ChangeTextfield.
                If item.bShowComboBox = True Then
                    item.ChangeTextfield()
                End If

                iJumper += item.DataSize
            Else
                'NOTE: Input byte array was not interpreted 
                ' PROBLEM: Change combobox is an event function with no data sourr results
                item.ChangeTextfield()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Encodes an entry's Value string into bytes. The result is four bytes from BitConverter;
    ''' callers copy only the first DataSize of them.
    ''' </summary>
    Public Function ConvertAllToArray(oItem As LOGICdriveParameter) As Byte()
        Dim aTempArray() As Byte
        Dim sValue As String = oItem.Value
        Dim dTemp As Double

        Select Case oItem.TextFieldControl._InputDataType

            Case EnhancedTextbox.enInputDataType.SignedInteger


                ' A convert function called with True turns the display value back into the raw
                ' value.
                If Not oItem.sConvertFunction Is Nothing Then
                    dTemp = oItem.sConvertFunction.Invoke(sValue, True)
                Else
                    dTemp = CDbl(sValue)
                End If

                Dim iTemp As Integer

                ' The narrowing casts round to the nearest integer and throw OverflowException
                ' when the value does not fit the size. For example, -2 as Bit8 becomes -2, and
                ' its first little-endian byte is 254.
                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        iTemp = CSByte(dTemp)
                    Case EnumDataSize.Bit16
                        iTemp = CShort(dTemp)
                    Case EnumDataSize.Bit32
                        iTemp = CInt(dTemp)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

                aTempArray = BitConverter.GetBytes(iTemp)

            Case EnhancedTextbox.enInputDataType.Integer, EnhancedTextbox.enInputDataType.IPv4


                If Not oItem.sConvertFunction Is Nothing Then
                    dTemp = oItem.sConvertFunction.Invoke(sValue, True)
                Else
                    dTemp = CDbl(sValue)
                End If

                Dim tTemp As UInteger

                ' For example, 300 as Bit8 throws OverflowException in CByte, and 65535 as Bit16
                ' becomes the bytes 255, 255, 0, 0.
                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        tTemp = CByte(dTemp)
                    Case EnumDataSize.Bit16
                        tTemp = CUShort(dTemp)
                    Case EnumDataSize.Bit32
                        tTemp = CUInt(dTemp)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

                aTempArray = BitConverter.GetBytes(tTemp)

            ' Only signed, unsigned and IPv4 input types can be encoded; any other type throws.
            Case Else
                Throw New Exception("Parsen Failed!")

        End Select

        Return aTempArray
    End Function

    ''' <summary>
    ''' The inverse of ConvertAllToArray: it decodes DataSize bytes into a raw number, then applies
    ''' the convert function with False to get the display text.
    ''' </summary>
    Public Function ConvertAllToString(oItem As LOGICdriveParameter, aArray() As Byte) As String
        Dim sValue As String

        Select Case oItem.TextFieldControl._InputDataType


            Case EnhancedTextbox.enInputDataType.SignedInteger

                Dim iTemp As Integer

                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        ' Two's complement for one byte: 200 decodes as 200 - 256 = -56, and 100
                        ' stays 100.
                        iTemp = If(aArray(0) > 127, CInt(aArray(0)) - 256, CInt(aArray(0)))
                    Case EnumDataSize.Bit16
                        iTemp = BitConverter.ToInt16(aArray, 0)
                    Case EnumDataSize.Bit32
                        iTemp = BitConverter.ToInt32(aArray, 0)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

                If Not oItem.sConvertFunction Is Nothing Then
                    sValue = oItem.sConvertFunction.Invoke(iTemp, False)
                Else
                    sValue = iTemp
                End If


            Case EnhancedTextbox.enInputDataType.Integer, EnhancedTextbox.enInputDataType.IPv4
                Dim uiTemp As UInteger

                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        ' Unsigned sizes decode directly; two bytes 16 and 39 give 16 + 39 * 256 =
                        ' 10000.
                        uiTemp = aArray(0)
                    Case EnumDataSize.Bit16
                        uiTemp = BitConverter.ToUInt16(aArray, 0)
                    Case EnumDataSize.Bit32
                        uiTemp = BitConverter.ToUInt32(aArray, 0)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select


                ' The raw number is converted to text implicitly when no convert function is
                ' present.
                If Not oItem.sConvertFunction Is Nothing Then
                    sValue = oItem.sConvertFunction.Invoke(uiTemp, False)
                Else
                    sValue = uiTemp
                End If

            Case Else
                Throw New Exception("Parsen Failed!")
        End Select

        Return sValue
    End Function

    ''' <summary>
    ''' Parses the Value string into a raw number with a range check based on DataSize. If a convert
    ''' function exists, it is applied with True and the result is cast to Integer.
    ''' </summary>
    Public Function ConvertParameterToValue(oItem As LOGICdriveParameter) As Long
        Dim sValue As String = oItem.Value
        Dim iValue As Long = 0

        Select Case oItem.TextFieldControl._InputDataType
            Case EnhancedTextbox.enInputDataType.SignedInteger

                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        ' Both 8- and 16-bit signed values are parsed through CShort, so text
                        ' outside the Short range throws OverflowException.
                        iValue = CShort(sValue)
                    Case EnumDataSize.Bit16
                        iValue = CShort(sValue)
                    Case EnumDataSize.Bit32
                        iValue = CInt(sValue)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

                If Not oItem.sConvertFunction Is Nothing Then
                    iValue = CInt(oItem.sConvertFunction.Invoke(iValue, True))
                End If

                Return iValue

            Case EnhancedTextbox.enInputDataType.Integer, EnhancedTextbox.enInputDataType.IPv4

                Select Case oItem.DataSize
                    Case EnumDataSize.Bit8
                        ' Both 8- and 16-bit unsigned values are parsed through CUShort.
                        iValue = CUShort(sValue)
                    Case EnumDataSize.Bit16
                        iValue = CUShort(sValue)
                    Case EnumDataSize.Bit32
                        If CUInt(sValue) > UInteger.MaxValue Then Throw New Exception("Unable to Convert Parameter!")
                        iValue = CUInt(sValue)
                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

                If Not oItem.sConvertFunction Is Nothing Then
                    iValue = CInt(oItem.sConvertFunction.Invoke(iValue, True))
                End If

                Return iValue

            Case Else
                Throw New Exception("Parsen Failed!")
        End Select

    End Function

    ''' <summary>
    ''' This function will convert an internal value into a parameter TextControl-valid string.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <param name="iValue"></param>
    ''' <remarks>The internal value and the TextControl will only stay 1:1 identical if no custom ConvertFunction is in place. Else the externally visible value will
    ''' differ from the internal value.</remarks>
    Public Sub ConvertValueToParameter(oItem As LOGICdriveParameter, iValue As Long)

        ' The input type and size are checked only to reject unsupported combinations; all three
        ' sizes write the text the same way.
        Select Case oItem.TextFieldControl._InputDataType

            Case EnhancedTextbox.enInputDataType.SignedInteger

                Select Case oItem.DataSize

                    Case EnumDataSize.Bit8, EnumDataSize.Bit16, EnumDataSize.Bit32

                        If Not oItem.sConvertFunction Is Nothing Then
                            oItem.TextFieldControl.Text = oItem.sConvertFunction.Invoke(iValue, False)
                        Else
                            oItem.TextFieldControl.Text = CStr(iValue)
                        End If

                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

            Case EnhancedTextbox.enInputDataType.Integer, EnhancedTextbox.enInputDataType.IPv4

                Select Case oItem.DataSize

                    Case EnumDataSize.Bit8, EnumDataSize.Bit16, EnumDataSize.Bit32

                        If Not oItem.sConvertFunction Is Nothing Then
                            oItem.TextFieldControl.Text = oItem.sConvertFunction.Invoke(iValue, False)
                        Else
                            oItem.TextFieldControl.Text = CStr(iValue)
                        End If

                    Case Else
                        Throw New Exception("Parsen Failed!")
                End Select

            Case Else
                Throw New Exception("Parsen Failed!")
        End Select
    End Sub

    ''' <summary>
    ''' Delegates to clsCRC16 over the whole array passed in, which is the bytes collected so far by
    ''' ParseDataToAByteArray.
    ''' </summary>
    Private Function Generate_CRC(aArray() As Byte) As Integer
        Return clsCRC16.calculateCRC16CCITT1021_0x29B1(aArray, aArray.Count)
    End Function

End Class
End Namespace
