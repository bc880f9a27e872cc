' Models one parameter of a device data structure and gives it a WinForms editing row. Layout
' metadata (byte and bit size and offset, range, factor, unit, enum, string or byte-array mode) is
' persisted through the field descriptor properties, and the current value is held as a string in
' sValue. On first request the class builds either a full editing panel or a compact selection
' panel. The full panel's single input control depends on the mode: a combo box for a plain enum,
' a column of check boxes for flag enums, a text box for string or byte-array values, and an
' EnhancedTextbox otherwise. A per-layer ACL dictionary, together with the layer chosen by
' SetNewActiveLayer, drives the access icon, visibility and enablement through UpdateAccess.
' Control handlers write user edits back into sValue, CheckInputValue checks values against the
' mode's rules, and ConvertAllToArray and ConvertAllToString convert between sValue and raw bytes.
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Garrovik.Communication
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools
Imports Garrovik.UserControls

Namespace ObjectData
''' <summary>
''' Properties carrying clsFieldDescriptor name a column and default for
''' enTableNames.LogicLinkParameter. Properties marked XmlIgnore are runtime state computed from
''' fields, dictionaries or the generated controls.
''' </summary>
<clsClassDescriptorAttribut(enTableNames.LogicLinkParameter)>
Public Class LogicLinkParameter
    Implements ISerializationInterface

    ''' <summary>
    ''' Pairs a numeric enum value with its display text. ToString returns only the text, so the
    ''' ComboBox shows the name, while the Value setter and GenerateFullParameter find the selected
    ''' item by comparing iValue.
    ''' </summary>
    Private Structure ComboBoxItem
        Public iValue As Integer
        Public sName As String
        Public Sub New(iValu As Integer, sName As String)
            iValue = iValu
            Me.sName = sName
        End Sub

        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Structure

    ''' <summary>
    ''' Height of one panel row. It is also the horizontal step after the selection check box and
    ''' the vertical spacing between flag check boxes.
    ''' </summary>
    Private Const PANEL_HEIGHT As Integer = 25

#Region "Declarations"

    ''' <summary>
    ''' The two panels are built lazily by GenerateFullParameter and GenerateSelectParameter. The
    ''' full panel gets at most one kind of input control, and the Value setter and
    ''' UpdateUsedControl test for it in the same order: enhanced text box, text box, combo box,
    ''' check box list.
    ''' </summary>
    Private paFullPanel As Panel
    Private paSelectPanel As Panel
    Private pbAccessInfo As PictureBox
    Private cbSelectedCheckBox As CheckBox
    Private laTextControl As Label
    Private pbParameterNotSet As PictureBox
    Private tfEnhancedTextFieldControl As EnhancedTextbox
    Private tbTextBoxControl As TextBox
    Private cbComboBoxControl As ComboBox
    ''' <summary>
    ''' Holds one check box per flag entry of the enum, each Tag holding that entry's value.
    ''' liCheckBoxText holds the matching label at the same index.
    ''' </summary>
    Private liCheckBoxControl As List(Of CheckBox)
    Private liCheckBoxText As List(Of Label)
    Private laBorderControl As Label
    Private laUnitControl As Label

    ''' <summary>
    ''' Picks which dicAccess entry governs access. UpdateAccess does nothing while it is UNKNOWN,
    ''' and CheckInputValue then skips error coloring.
    ''' </summary>
    Private enActiveLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers

    Private iUUID As Int32
    Private iACLUUID As Int32
    Private iGroupID As Int32
    Private iRunTimeParaID As Int32
    Private iSystemParaID As Int32
    Private iProductionParaID As Int32
    Private sShowName As String
    Private iSizeInStructBytes As Int32
    Private iOffsetinStructBytes As Int32
    Private iSizeInBits As Int32
    Private iBitOffset As Int32
    Private sHint As String
    Private dMin As Double
    Private dMax As Double
    ''' <summary>
    ''' Scale between the displayed value and the raw value: raw = displayed / factor, and displayed
    ''' = factor * raw. Zero means no scaling.
    ''' </summary>
    Private dFactor As Double
    Private sUint As String
    Private oLLEnum As LogicLinkEnum
    Private bUseEnumFlags As Boolean
    Private bUseEnum As Boolean
    Private bUseAsString As Boolean
    Private bUseAsByteArray As Boolean
    Private iMinLength As Int32
    Private iMaxLength As Int32
    Private oTag As Object
    ''' <summary>
    ''' ACL bits per parameter layer. The constructor seeds the runtime, system and production
    ''' layers with None so that indexing by those layers cannot fail.
    ''' </summary>
    Private dicAccess As Dictionary(Of Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, enACL_Layout)
    ''' <summary>
    ''' Not assigned within this class, so it keeps Undefined. That routes both conversions through
    ''' the fixed-point branch.
    ''' </summary>
    Private enValueType As EnhancedTextbox.enInputDataType = EnhancedTextbox.enInputDataType.Undefined
    Private bSelected As Boolean
    ''' <summary>
    ''' These three fields cache the last result of UpdateAccess, so a panel built later starts with
    ''' the current visibility, access icon and enablement.
    ''' </summary>
    Private bParameterActualVisible As Boolean = False
    Private imAccessImage As Image = Nothing
    Private bUsedControlEnable As Boolean = False
    Private bACLParameter As Boolean
    Private bParameterNotSet As Boolean
    ''' <summary>
    ''' Current value as text. Control handlers write it directly without validation; only the Value
    ''' setter and the panel builders run CheckInputValue on it.
    ''' </summary>
    Private sValue As String = String.Empty
    Private bSuperUser As Boolean = False
    ''' <summary>
    ''' One-shot 250 ms timer that restores the text box background after a rejected keystroke has
    ''' flashed it red.
    ''' </summary>
    Private tEffectTimer As Timer
    Private colBackError As Color = Color.OrangeRed
    Private colBackNoError As Color = Color.White
    Private dConvert As LogicLinkParameterCollection.ConvertToLanguage

#End Region

#Region "Events"


    ''' <summary>
    ''' Raised when the user toggles the selection check box; it passes this parameter.
    ''' </summary>
    Event _SelectedChange(oLLParameter As LogicLinkParameter)
    ''' <summary>
    ''' Reports a valid or invalid input state, keyed by the input control's Name, which is set to
    ''' ParameterName.
    ''' </summary>
    Event _ValidUpdate(sender As String, bValid As Boolean)
    ''' <summary>
    ''' Raised when the text box gains or loses focus. It carries whether to show the hint, whether
    ''' hex input applies, and MinValue and MaxValue converted to Integer.
    ''' </summary>
    Event _ShowAllowedChars(bShowInfo As Boolean, bHexString As Boolean, iMinChar As Integer, iMaxChar As Integer)


#End Region

#Region "Properties"

    ''' <summary>
    ''' Masks the active layer's ACL with the Write bit. The active layer must have an entry in
    ''' dicAccess, because the dictionary indexer throws for a missing key such as UNKNOWN.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property WriteAccess() As Boolean
        Get
            Return (dicAccess(enActiveLayer) And enACL_Layout.Write) <> enACL_Layout.None
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property ReadAccess() As Boolean
        Get
            Return (dicAccess(enActiveLayer) And enACL_Layout.Read) <> enACL_Layout.None
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Active_ACL_Layer() As enACL_Layout
        Get
            Return dicAccess(enActiveLayer)
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the full panel; later reads return the same instance until
    ''' DisposeControlls clears it.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property FullPanel() As Panel
        Get
            GenerateFullParameter()
            Return paFullPanel
        End Get
    End Property

    ''' <summary>
    ''' GenerateSelectParameter assigns the same pbAccessInfo, cbSelectedCheckBox, pbParameterNotSet
    ''' and laTextControl fields as GenerateFullParameter. Once both panels exist, those fields
    ''' refer to the controls of whichever panel was built last.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property SelectPanel() As Panel
        Get
            GenerateSelectParameter()
            Return paSelectPanel
        End Get
    End Property


    ''' <summary>
    ''' The full panel takes priority over the selection panel whenever both exist.
    ''' </summary>
    <XmlIgnore()>
    Public Property PanelLocation() As Point
        Get
            If (paFullPanel IsNot Nothing) Then
                Return paFullPanel.Location
            ElseIf (paSelectPanel IsNot Nothing) Then
                Return paSelectPanel.Location
            End If
        End Get
        Set(value As Point)
            If (paFullPanel IsNot Nothing) Then
                paFullPanel.Location = value
            ElseIf (paSelectPanel IsNot Nothing) Then
                paSelectPanel.Location = value
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property PanelVisible() As Boolean
        Get
            ' Same priority as PanelLocation; returns False when neither panel has been built.
            If (paFullPanel IsNot Nothing) Then
                Return paFullPanel.Visible
            ElseIf (paSelectPanel IsNot Nothing) Then
                Return paSelectPanel.Visible
            End If
            Return False
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property PanelHeight() As Integer
        Get
            ' Returns 0 when no panel exists. For flag enums the full panel's height grows with
            ' the number of check boxes.
            If (paFullPanel IsNot Nothing) Then
                Return paFullPanel.Size.Height
            ElseIf (paSelectPanel IsNot Nothing) Then
                Return paSelectPanel.Size.Height
            End If
            Return 0
        End Get
    End Property

    <XmlIgnore()>
    Public Property LLEnum() As LogicLinkEnum
        Get
            Return oLLEnum
        End Get
        Set(value As LogicLinkEnum)
            oLLEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the not-set icon in step with the flag; the empty-document image is shown while it is
    ''' set. User edits through the handlers clear it.
    ''' </summary>
    <XmlIgnore()>
    Public Property ParameterNotSet() As Boolean
        Get
            Return bParameterNotSet
        End Get
        Set(ByVal value As Boolean)
            bParameterNotSet = value
            ' The icon exists only after a panel has been built, so before that the setter only
            ' stores the flag.
            If (pbParameterNotSet IsNot Nothing) Then
                If (bParameterNotSet) Then
                    pbParameterNotSet.Image = My.Resources.document_empty
                Else
                    pbParameterNotSet.Image = Nothing
                End If
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public Property Tag() As Object
        Get
            Return oTag
        End Get
        Set(ByVal value As Object)
            oTag = value
        End Set
    End Property

    <clsFieldDescriptor("UUID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property UUID() As Int32
        Get
            Return iUUID
        End Get
        Set(value As Int32)
            iUUID = value
        End Set
    End Property

    <clsFieldDescriptor("ACL_UUID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property ACL_UUID() As Int32
        Get
            Return iACLUUID
        End Get
        Set(value As Int32)
            iACLUUID = value
        End Set
    End Property

    <clsFieldDescriptor("Group_ID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property GroupID() As Int32
        Get
            Return iGroupID
        End Get
        Set(value As Int32)
            iGroupID = value
        End Set
    End Property

    <clsFieldDescriptor("RunTimeParameterID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property RunTimeParaID() As Int32
        Get
            Return iRunTimeParaID
        End Get
        Set(value As Int32)
            iRunTimeParaID = value
        End Set
    End Property

    <clsFieldDescriptor("SystemParameterID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property SystemParaID() As Int32
        Get
            Return iSystemParaID
        End Get
        Set(value As Int32)
            iSystemParaID = value
        End Set
    End Property

    <clsFieldDescriptor("ProductionParameterID", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property ProductionParaID() As Int32
        Get
            Return iProductionParaID
        End Get
        Set(value As Int32)
            iProductionParaID = value
        End Set
    End Property

    <clsFieldDescriptor("ParameterName", GetType(String), "", , enTableNames.LogicLinkParameter)>
    Public Property ParameterName() As String
        Get
            Return sShowName
        End Get
        Set(value As String)
            sShowName = value
        End Set
    End Property

    ''' <summary>
    ''' Of the size and offset properties, only SizeInBits (conversion width) and SizeInStructBytes
    ''' (text box MaxLength) are read by this class; the others are stored metadata.
    ''' </summary>
    <clsFieldDescriptor("Size_in_Structure_in_Bytes", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property SizeInStructBytes() As Int32
        Get
            Return iSizeInStructBytes
        End Get
        Set(value As Int32)
            iSizeInStructBytes = value
        End Set
    End Property

    <clsFieldDescriptor("Offset_in_Structure_in_Bytes", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property OffsetInStructBytes() As Int32
        Get
            Return iOffsetinStructBytes
        End Get
        Set(value As Int32)
            iOffsetinStructBytes = value
        End Set
    End Property

    <clsFieldDescriptor("Size_In_Bits", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property SizeInBits() As Int32
        Get
            Return iSizeInBits
        End Get
        Set(value As Int32)
            iSizeInBits = value
        End Set
    End Property

    <clsFieldDescriptor("Offset_In_Bits", GetType(Int32), -1, , enTableNames.LogicLinkParameter)>
    Public Property OffsetInBits() As Int32
        Get
            Return iBitOffset
        End Get
        Set(value As Int32)
            iBitOffset = value
        End Set
    End Property

    <clsFieldDescriptor("Hint", GetType(String), "", , enTableNames.LogicLinkParameter)>
    Public Property Hint() As String
        Get
            Return sHint
        End Get
        Set(value As String)
            sHint = value
        End Set
    End Property

    ''' <summary>
    ''' MinValue and MaxValue bound the numeric value in numeric mode. In string mode they bound the
    ''' character codes allowed in the text.
    ''' </summary>
    <clsFieldDescriptor("MinValue", GetType(Double), 0, , enTableNames.LogicLinkParameter)>
    Public Property MinValue() As Double
        Get
            Return dMin
        End Get
        Set(value As Double)
            dMin = value
        End Set
    End Property

    <clsFieldDescriptor("MaxValue", GetType(Double), 0, , enTableNames.LogicLinkParameter)>
    Public Property MaxValue() As Double
        Get
            Return dMax
        End Get
        Set(value As Double)
            dMax = value
        End Set
    End Property

    <clsFieldDescriptor("Factor", GetType(Double), 0, , enTableNames.LogicLinkParameter)>
    Public Property Factor() As Double
        Get
            Return dFactor
        End Get
        Set(value As Double)
            dFactor = value
        End Set
    End Property

    <clsFieldDescriptor("Unit", GetType(String), "", , enTableNames.LogicLinkParameter)>
    Public Property Unit() As String
        Get
            Return sUint
        End Get
        Set(value As String)
            sUint = value
        End Set
    End Property

    ''' <summary>
    ''' Persisted form of the enum. Null or empty text clears oLLEnum; otherwise a LogicLinkEnum is
    ''' created on demand and fills itself through EnumerationForXML. The getter returns Nothing
    ''' when no enum is set.
    ''' </summary>
    <clsFieldDescriptor("LLEnumString", GetType(String), "", , enTableNames.LogicLinkParameter)>
    Public Property LLEnumString() As String
        Get
            If (oLLEnum Is Nothing) Then
                Return Nothing
            Else
                Return oLLEnum.EnumerationForXML
            End If
        End Get
        Set(value As String)
            If (value Is Nothing OrElse value.Equals(String.Empty)) Then
                oLLEnum = Nothing
            Else
                If (oLLEnum Is Nothing) Then
                    oLLEnum = New LogicLinkEnum
                End If
                oLLEnum.EnumerationForXML = value
            End If
        End Set
    End Property

    <clsFieldDescriptor("Use_Enum_with_Flags", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property UseEnumFlags() As Boolean
        Get
            Return bUseEnumFlags
        End Get
        Set(value As Boolean)
            bUseEnumFlags = value
        End Set
    End Property

    <clsFieldDescriptor("Use_Enum", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property UseEnum() As Boolean
        Get
            Return bUseEnum
        End Get
        Set(value As Boolean)
            bUseEnum = value
        End Set
    End Property

    <clsFieldDescriptor("Use_String", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property UseAsString() As Boolean
        Get
            Return bUseAsString
        End Get
        Set(value As Boolean)
            bUseAsString = value
        End Set
    End Property

    <clsFieldDescriptor("Use_ByteArray", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property UseAsByteArray() As Boolean
        Get
            Return bUseAsByteArray
        End Get
        Set(value As Boolean)
            bUseAsByteArray = value
        End Set
    End Property

    ''' <summary>
    ''' In string mode these are the allowed text lengths. In byte-array mode MaxLength is the
    ''' required byte count, so the hex text must have 2 * MaxLength characters.
    ''' </summary>
    <clsFieldDescriptor("Min_Length", GetType(Int32), 0, , enTableNames.LogicLinkParameter)>
    Public Property MinLength() As Int32
        Get
            Return iMinLength
        End Get
        Set(value As Int32)
            iMinLength = value
        End Set
    End Property

    <clsFieldDescriptor("Max_Length", GetType(Int32), 0, , enTableNames.LogicLinkParameter)>
    Public Property MaxLength() As Int32
        Get
            Return iMaxLength
        End Get
        Set(value As Int32)
            iMaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the value, pushes it into whichever input control exists, and then validates it.
    ''' </summary>
    <clsFieldDescriptor("Value", GetType(String), "", , enTableNames.LogicLinkParameter)>
    Public Property Value() As String
        Get
            Return sValue
        End Get
        Set(ByVal value As String)
            sValue = value

            ' The change handler is detached while Text is set, so the programmatic update does
            ' not run TextFieldControl_TextChanged. For the enhanced box that handler would
            ' culture-convert sValue again and clear ParameterNotSet.
            If (tfEnhancedTextFieldControl IsNot Nothing) Then
                RemoveHandler tfEnhancedTextFieldControl.TextChanged, AddressOf TextFieldControl_TextChanged
                tfEnhancedTextFieldControl.Text = value
                AddHandler tfEnhancedTextFieldControl.TextChanged, AddressOf TextFieldControl_TextChanged

            ElseIf (tbTextBoxControl IsNot Nothing) Then
                RemoveHandler tbTextBoxControl.TextChanged, AddressOf TextFieldControl_TextChanged
                tbTextBoxControl.Text = value
                AddHandler tbTextBoxControl.TextChanged, AddressOf TextFieldControl_TextChanged

            ElseIf (cbComboBoxControl IsNot Nothing) Then
                ' An empty value counts as 0. IIf returns Object and the result is converted to
                ' Integer on assignment, so "5" becomes 5. If no item has that value, the
                ' selection is left as it was.
                Dim iUsedValue As Integer = IIf(sValue.Equals(String.Empty), "0", sValue)
                For Each oCBItem As ComboBoxItem In cbComboBoxControl.Items
                    If oCBItem.iValue = iUsedValue Then
                        RemoveHandler cbComboBoxControl.SelectedIndexChanged, AddressOf ComboBoxControl_SelectedIndexChanged
                        cbComboBoxControl.SelectedItem = oCBItem
                        AddHandler cbComboBoxControl.SelectedIndexChanged, AddressOf ComboBoxControl_SelectedIndexChanged
                        Exit For
                    End If
                Next
            ElseIf (liCheckBoxControl IsNot Nothing AndAlso liCheckBoxControl.Count > 0) Then
                Dim iUsedValue As Integer = IIf(sValue.Equals(String.Empty), "0", sValue)
                For Each cbControl As CheckBox In liCheckBoxControl
                    RemoveHandler cbControl.CheckedChanged, AddressOf CheckBoxControl_CheckedChanged
                    ' A box is checked when its flag bit is set in the value. With tags 1, 2 and
                    ' 4, the value 5 checks the boxes tagged 1 and 4.
                    cbControl.Checked = (iUsedValue And CLng(cbControl.Tag))
                    AddHandler cbControl.CheckedChanged, AddressOf CheckBoxControl_CheckedChanged
                Next
            End If

            ' Runs for every mode after the control update. The return value is ignored; the call
            ' matters for its coloring and for the extra combo item it may add.
            CheckInputValue(sValue)
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag; the selection check box is not changed. SetSelectedCheckBox updates
    ''' both.
    ''' </summary>
    <clsFieldDescriptor("Selected", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property Selected() As Boolean
        Get
            Return bSelected
        End Get
        Set(ByVal value As Boolean)
            bSelected = value
        End Set
    End Property

    <clsFieldDescriptor("ACL_Parameter", GetType(Boolean), False, , enTableNames.LogicLinkParameter)>
    Public Property ACLParameter() As Boolean
        Get
            Return bACLParameter
        End Get
        Set(ByVal value As Boolean)
            bACLParameter = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the runtime layer's ACL as Int32 for persistence. The getter returns 0 when the
    ''' layer has no entry; the setter creates the dictionary and the entry if they are missing.
    ''' </summary>
    <clsFieldDescriptor("ACL_Runtime", GetType(Int32), 0, , enTableNames.LogicLinkParameter)>
    Public Property ACL_Runtime() As Int32
        Get
            Return IIf(dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER), dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER), 0)
        End Get
        Set(value As Int32)
            If (dicAccess IsNot Nothing AndAlso dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER)) Then
                dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER) = value
            Else
                If (dicAccess Is Nothing) Then
                    dicAccess = New Dictionary(Of Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, enACL_Layout)
                End If
                dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ACL_Runtime, for the system layer.
    ''' </summary>
    <clsFieldDescriptor("ACL_System", GetType(Int32), 0, , enTableNames.LogicLinkParameter)>
    Public Property ACL_System() As Int32
        Get
            Return IIf(dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER), dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER), 0)
        End Get
        Set(value As Int32)
            If (dicAccess IsNot Nothing AndAlso dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER)) Then
                dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER) = value
            Else
                If (dicAccess Is Nothing) Then
                    dicAccess = New Dictionary(Of Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, enACL_Layout)
                End If
                dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ACL_Runtime, for the production layer.
    ''' </summary>
    <clsFieldDescriptor("ACL_Production", GetType(Int32), 0, , enTableNames.LogicLinkParameter)>
    Public Property ACL_Production() As Int32
        Get
            Return IIf(dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER), dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER), 0)
        End Get
        Set(value As Int32)
            If (dicAccess IsNot Nothing AndAlso dicAccess.ContainsKey(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER)) Then
                dicAccess(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER) = value
            Else
                If (dicAccess Is Nothing) Then
                    dicAccess = New Dictionary(Of Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, enACL_Layout)
                End If
                dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER, value)
            End If
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Seeds all three layers with no access, so the ACL properties and UpdateAccess find an entry
    ''' before any ACL is loaded.
    ''' </summary>
    Public Sub New()
        dicAccess = New Dictionary(Of Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, enACL_Layout)
        dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER, enACL_Layout.None)
        dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER, enACL_Layout.None)
        dicAccess.Add(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER, enACL_Layout.None)
    End Sub

    ''' <summary>
    ''' Changing the layer immediately reapplies the access image, visibility and enablement to any
    ''' controls already built.
    ''' </summary>
    Public Sub SetNewActiveLayer(enNewLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers)
        enActiveLayer = enNewLayer
        UpdateAccess()
    End Sub

    ''' <summary>
    ''' Only stores the flag. It takes effect at the next UpdateAccess, run by SetNewActiveLayer or
    ''' when a full panel is built.
    ''' </summary>
    Public Sub ActivateSuperUser(bActivate As Boolean)
        bSuperUser = bActivate
    End Sub

    ''' <summary>
    ''' Serializes this instance through clsXmlHelper.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Dim sXML As String = Nothing
        Return clsXmlHelper.getXmlStringFromObject(Of LogicLinkParameter)(Me, Nothing, Nothing, sXML, False, True)
    End Function


    ''' <summary>
    ''' Converts sValue to raw bytes in aValue. In string mode it returns the ASCII byte count. In
    ''' byte-array mode it returns the byte count when that equals MaxLength and the negated count
    ''' otherwise. In numeric mode it returns 8, 16 or 32 bits. Error codes are -1 for floating
    ''' point or an unsupported width, -20 for a failed conversion, and -10 when no branch returns.
    ''' </summary>
    Public Function ConvertAllToArray(ByRef aValue As Byte()) As Integer
        Dim sSourceString As String = Me.Value
        If (bUseAsString) Then
            aValue = Encoding.ASCII.GetBytes(sSourceString)
            Return aValue.Length
        ElseIf (bUseAsByteArray) Then
            ' An empty byte-array value becomes all zeros of full length. For example, MaxLength 4
            ' gives "00000000" and four zero bytes.
            If (sSourceString Is Nothing OrElse sSourceString.Length = 0 OrElse sSourceString.Equals(String.Empty)) Then
                sSourceString = ""
                sSourceString = sSourceString.PadLeft(iMaxLength * 2, "0")
            End If
            aValue = Tools.Utilities.clsConvert.convertHexStringToBytes(sSourceString)
            If (aValue.Length = iMaxLength) Then
                Return aValue.Length
            End If
            ' The wrong length is returned negated, so callers can tell it apart from success and
            ' still see the count.
            Return -aValue.Length
        Else
            Try
                Dim dValue As Double
                ' Turns the displayed value back into the raw value. For example, "12.5" with
                ' Factor 0.5 gives 25.
                If (Me.Factor <> 0D) Then
                    dValue = CDbl(sSourceString) / Factor
                Else
                    dValue = CDbl(sSourceString)
                End If

                Select Case Me.enValueType
                    Case EnhancedTextbox.enInputDataType.FloatingPoint
                        Return -1
                    Case EnhancedTextbox.enInputDataType.Undefined, EnhancedTextbox.enInputDataType.FixPoint
                        ' Widths 1 to 8 all produce a single byte and report 8. Widths 16 and 32
                        ' use BitConverter in the machine's byte order, so 25 at 16 bits gives
                        ' {25, 0} on a little-endian machine.
                        Select Case Me.SizeInBits
                            Case 1 To 8
                                aValue = {CByte(dValue)}
                                Return 8
                            Case 16
                                aValue = BitConverter.GetBytes(CUShort(dValue))
                                Return 16
                            Case 32
                                aValue = BitConverter.GetBytes(CUInt(dValue))
                                Return 32
                            Case Else
                                Return -1
                        End Select
                End Select
            Catch ex As Exception
                ' Covers text that CDbl cannot parse and values out of range for the target type.
                ' For example, 300 at 8 bits fails CByte.
                Return -20
            End Try
        End If

        ' Reached when enValueType is neither FloatingPoint, Undefined nor FixPoint, since that
        ' Select Case has no Case Else.
        Return -10
    End Function

    ''' <summary>
    ''' The inverse of ConvertAllToArray. It turns raw bytes into the display string and, on a
    ''' positive result, assigns it through the Value property, which updates the control and
    ''' validates. It returns the string length or a negative code.
    ''' </summary>
    Public Function ConvertAllToString(aArray As Byte()) As Integer
        Dim iReturn As Integer
        Dim aUsedByteArray As Byte() = aArray.Clone
        Dim sConvertetString As String = ""

        If (bUseAsString) Then
            ' NUL characters are trimmed from both ends, so a zero-padded fixed-size buffer yields
            ' only its text. An all-zero buffer gives length 0, and Value is then left unchanged.
            sConvertetString = Encoding.ASCII.GetString(aArray).Trim(ControlChars.NullChar)
            iReturn = sConvertetString.Length
        ElseIf (bUseAsByteArray) Then
            Dim sbString As New StringBuilder
            ' Each byte becomes two uppercase hex digits, so {10, 255} gives "0AFF". Its length of
            ' 4 counts as success only when MaxLength is 2.
            For Each byValue As Byte In aArray
                sbString.Append(byValue.ToString("X2"))
            Next
            sConvertetString = sbString.ToString

            If (sConvertetString.Length = iMaxLength * 2) Then
                iReturn = sConvertetString.Length
            Else
                iReturn = -sConvertetString.Length
            End If
        Else
            Try
                Dim dValue As UInt32
                Select Case Me.enValueType
                    Case EnhancedTextbox.enInputDataType.FloatingPoint
                        iReturn = -1
                    Case EnhancedTextbox.enInputDataType.Undefined, EnhancedTextbox.enInputDataType.FixPoint
                        Select Case Me.SizeInBits
                            Case 1 To 8
                                ' Only the first 1, 2 or 4 bytes are read. A shorter array throws,
                                ' which yields -20.
                                dValue = aUsedByteArray(0)
                            Case 16
                                dValue = BitConverter.ToUInt16(aUsedByteArray, 0)
                            Case 32
                                dValue = BitConverter.ToUInt32(aUsedByteArray, 0)
                            Case Else
                                Return -1
                        End Select

                        ' Scales the raw value for display, so raw 25 with Factor 0.5 becomes
                        ' "12.5". The implicit Double-to-String conversion uses the current
                        ' culture.
                        If (Factor <> 0D) Then
                            sConvertetString = Factor * dValue
                        Else
                            sConvertetString = dValue
                        End If

                        iReturn = sConvertetString.Length
                End Select
            Catch ex As Exception
                iReturn = -20
            End Try
        End If
        ' Only successful conversions overwrite Value. Failures and empty results leave the
        ' previous value and control contents in place.
        If iReturn > 0 Then
            Value = sConvertetString
        End If
        Return iReturn
    End Function


    ''' <summary>
    ''' Updates the check box and the field without raising _SelectedChange, because the handler is
    ''' detached around the change. A panel must already be built so that cbSelectedCheckBox exists.
    ''' </summary>
    Public Sub SetSelectedCheckBox(bValue As Boolean)
        RemoveHandler cbSelectedCheckBox.CheckedChanged, AddressOf cbSelectedCheckBox_CheckedChanged
        cbSelectedCheckBox.Checked = bValue
        bSelected = bValue
        AddHandler cbSelectedCheckBox.CheckedChanged, AddressOf cbSelectedCheckBox_CheckedChanged
    End Sub


    ''' <summary>
    ''' Releases every generated control, then sets each field and both panels to Nothing. After
    ''' this the FullPanel and SelectPanel getters build new panels on their next read.
    ''' </summary>
    Public Sub DisposeControlls()

        ' Children of each panel are disposed first. The control fields are then disposed
        ' individually with their handlers detached, and the panels themselves are disposed last.
        oTag = Nothing

        'Full Parameterpanel
        If (paFullPanel IsNot Nothing) Then
            With paFullPanel
                For Each oControl As Control In .Controls
                    oControl.Dispose()
                Next
            End With
        End If

        If (paSelectPanel IsNot Nothing) Then
            With paSelectPanel
                For Each oControl As Control In .Controls
                    oControl.Dispose()
                Next
            End With
        End If

        If (pbParameterNotSet IsNot Nothing) Then
            pbParameterNotSet.Dispose()
            pbParameterNotSet = Nothing
        End If

        If (cbComboBoxControl IsNot Nothing) Then
            RemoveHandler cbComboBoxControl.SelectedIndexChanged, AddressOf ComboBoxControl_SelectedIndexChanged
            cbComboBoxControl.Dispose()
            cbComboBoxControl = Nothing
        End If

        ' The timer is stopped before disposal so its Tick cannot reach a disposed text box.
        If tEffectTimer IsNot Nothing Then
            tEffectTimer.Enabled = False
            RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
            tEffectTimer.Dispose()
            tEffectTimer = Nothing
        End If

        If (tbTextBoxControl IsNot Nothing) Then
            RemoveHandler tbTextBoxControl.TextChanged, AddressOf TextFieldControl_TextChanged
            RemoveHandler tbTextBoxControl.KeyPress, AddressOf tbTextBoxControl_KeyPress
            RemoveHandler tbTextBoxControl.KeyDown, AddressOf tbTextBoxControl_KeyDown
            RemoveHandler tbTextBoxControl.KeyUp, AddressOf tbTextBoxControl_KeyUp
            RemoveHandler tbTextBoxControl.Leave, AddressOf tbTextBoxControl_Leave
            tbTextBoxControl.Dispose()
            tbTextBoxControl = Nothing
        End If

        If (tfEnhancedTextFieldControl IsNot Nothing) Then
            RemoveHandler tfEnhancedTextFieldControl.TextChanged, AddressOf TextFieldControl_TextChanged
            RemoveHandler tfEnhancedTextFieldControl.EventValueExeedsLimits, AddressOf EnhancedValueInValid
            RemoveHandler tfEnhancedTextFieldControl.EventInputOKClearError, AddressOf EnhancedValueValid
            tfEnhancedTextFieldControl.Dispose()
            tfEnhancedTextFieldControl = Nothing
        End If

        If (laUnitControl IsNot Nothing) Then
            laUnitControl.Dispose()
            laUnitControl = Nothing
        End If

        If (laBorderControl IsNot Nothing) Then
            laBorderControl.Dispose()
            laBorderControl = Nothing
        End If

        If (liCheckBoxControl IsNot Nothing) Then
            For Each cbControl As CheckBox In liCheckBoxControl
                RemoveHandler cbControl.CheckedChanged, AddressOf CheckBoxControl_CheckedChanged
                cbControl.Dispose()
            Next
            liCheckBoxControl.Clear()
            liCheckBoxControl = Nothing
        End If

        If (liCheckBoxText IsNot Nothing) Then
            For Each laControl As Label In liCheckBoxText
                RemoveHandler laControl.Click, AddressOf Control_Click
                laControl.Dispose()
            Next
            liCheckBoxText.Clear()
            liCheckBoxText = Nothing
        End If


        If (laTextControl IsNot Nothing) Then
            RemoveHandler laTextControl.Click, AddressOf Control_Click
            laTextControl.Dispose()
            laTextControl = Nothing
        End If

        If (cbSelectedCheckBox IsNot Nothing) Then
            cbSelectedCheckBox.Dispose()
            cbSelectedCheckBox = Nothing
        End If

        If (pbAccessInfo IsNot Nothing) Then
            pbAccessInfo.Dispose()
            pbAccessInfo = Nothing
        End If

        If (paSelectPanel IsNot Nothing) Then
            AddHandler paSelectPanel.Click, AddressOf Panel_Click
            paSelectPanel.Dispose()
            paSelectPanel = Nothing
        End If

        If (paFullPanel IsNot Nothing) Then
            RemoveHandler paFullPanel.Click, AddressOf Panel_Click
            paFullPanel.Dispose()
            paFullPanel = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Overwrites or adds the ACL of one layer; the integer is converted to enACL_Layout.
    ''' UpdateAccess is not called, so the UI shows the change only after the next
    ''' SetNewActiveLayer.
    ''' </summary>
    Public Sub SetACL(enLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, iValue As Integer)
        dicAccess(enLayer) = iValue
    End Sub

    ''' <summary>
    ''' For the enhanced text box only, raises _ValidUpdate(True) when the box does not report an
    ''' exceeded value. In every other mode it does nothing.
    ''' </summary>
    Public Sub CheckUploadedValue()
        If (tfEnhancedTextFieldControl IsNot Nothing AndAlso Not tfEnhancedTextFieldControl._ValueExceeded) Then
            EnhancedValueValid(tfEnhancedTextFieldControl)
        End If
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Works out the access icon, enablement and visibility, then applies them to existing
    ''' controls. A super user gets full access on every layer. Otherwise the active layer's ACL
    ''' selects one of four states, and any other ACL value keeps the previous cached state.
    ''' </summary>
    Private Sub UpdateAccess()
        If (enActiveLayer <> Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.UNKNOWN) Then
            If (bSuperUser) Then
                imAccessImage = My.Resources.plain_ReadWrite
                bUsedControlEnable = True
                bParameterActualVisible = True
            Else
                Select Case dicAccess(enActiveLayer)
                    Case enACL_Layout.None
                        imAccessImage = Nothing
                        bUsedControlEnable = False
                        bParameterActualVisible = False
                    Case enACL_Layout.Read
                        imAccessImage = My.Resources.plain_Read
                        bUsedControlEnable = False
                        bParameterActualVisible = True
                    Case enACL_Layout.Write
                        imAccessImage = My.Resources.plain_Write
                        bUsedControlEnable = True
                        bParameterActualVisible = True
                    Case enACL_Layout.ReadWrite
                        imAccessImage = My.Resources.plain_ReadWrite
                        bUsedControlEnable = True
                        bParameterActualVisible = True
                    Case Else
                End Select
            End If

            If ((pbAccessInfo IsNot Nothing)) Then
                pbAccessInfo.Image = imAccessImage
            End If

            ' Only the full panel has an input control, so enablement is applied to it alone. The
            ' selection panel just follows visibility.
            If ((paFullPanel IsNot Nothing)) Then
                paFullPanel.Visible = bParameterActualVisible
                UpdateUsedControl(bUsedControlEnable)
            End If

            If ((paSelectPanel IsNot Nothing)) Then
                paSelectPanel.Visible = bParameterActualVisible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the single input control, checked in the same order the Value setter
    ''' uses. For flag enums every check box is set.
    ''' </summary>
    Private Sub UpdateUsedControl(bEnable As Boolean)
        If (tfEnhancedTextFieldControl IsNot Nothing) Then
            tfEnhancedTextFieldControl.Enabled = bEnable
            Exit Sub
        End If
        If (tbTextBoxControl IsNot Nothing) Then
            tbTextBoxControl.Enabled = bEnable
            Exit Sub
        End If

        If (cbComboBoxControl IsNot Nothing) Then
            cbComboBoxControl.Enabled = bEnable
            Exit Sub
        End If

        If (liCheckBoxControl IsNot Nothing AndAlso liCheckBoxControl.Count > 0) Then
            For Each cbControl As CheckBox In liCheckBoxControl
                cbControl.Enabled = bEnable
            Next
        End If
    End Sub

#Region "Sub routines controls LLP"
    ''' <summary>
    ''' Stores user edits. The enhanced box's text goes through clsConvert.convertObjectToCulture as
    ''' a Double with the current culture and de-DE, so sValue holds the converted form rather than
    ''' the raw text. The plain text box stores its text unchanged and leaves ParameterNotSet to its
    ''' KeyPress handler.
    ''' </summary>
    Private Sub TextFieldControl_TextChanged(sender As Object, e As System.EventArgs)
        If (tfEnhancedTextFieldControl IsNot Nothing) Then
            sValue = Tools.Utilities.clsConvert.convertObjectToCulture(tfEnhancedTextFieldControl.Text, GetType(Double), CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE")
            ParameterNotSet = False
        ElseIf (tbTextBoxControl IsNot Nothing) Then
            sValue = tbTextBoxControl.Text
        End If
    End Sub

    Private Sub ComboBoxControl_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If (cbComboBoxControl.SelectedItem Is Nothing) Then
            sValue = ""
        End If
        ' Stores the numeric value of the chosen entry as text, for example "3", and marks the
        ' parameter as set.
        sValue = CType(cbComboBoxControl.SelectedItem, ComboBoxItem).iValue.ToString
        ParameterNotSet = False
    End Sub

    ''' <summary>
    ''' Rebuilds the value by summing the Tag values of all checked boxes. Boxes tagged 1 and 4 give
    ''' "5"; the sum equals a bitwise OR when each tag is a distinct bit.
    ''' </summary>
    Private Sub CheckBoxControl_CheckedChanged(sender As Object, e As System.EventArgs)
        Dim iNewValue As Integer = 0
        For Each cbControl As CheckBox In liCheckBoxControl
            If (cbControl.Checked) Then
                iNewValue += CType(cbControl.Tag, Integer)
            End If
        Next
        sValue = iNewValue.ToString
        ParameterNotSet = False
    End Sub


    ''' <summary>
    ''' Mirrors the user's check into bSelected and notifies listeners with this parameter.
    ''' </summary>
    Private Sub cbSelectedCheckBox_CheckedChanged(sender As Object, e As System.EventArgs)
        bSelected = cbSelectedCheckBox.Checked
        RaiseEvent _SelectedChange(Me)
    End Sub

    ''' <summary>
    ''' Forwards the enhanced box's limit events as _ValidUpdate under the control's name, which is
    ''' the parameter name.
    ''' </summary>
    Private Sub EnhancedValueInValid(sender As Object, bValid As Boolean)
        RaiseEvent _ValidUpdate(tfEnhancedTextFieldControl.Name, False)
    End Sub

    Private Sub EnhancedValueValid(sender As Object)
        RaiseEvent _ValidUpdate(tfEnhancedTextFieldControl.Name, True)
    End Sub

#End Region

    ''' <summary>
    ''' Builds the full panel once. Controls are placed left to right by advancing iStartXPos:
    ''' access icon at 5, selection box at 45, name label at 70 (at most 150 wide), not-set icon at
    ''' 225, input control at 245, unit label at 430 and range hint at 460.
    ''' </summary>
    Private Sub GenerateFullParameter()
        Dim iStartXPos As Integer = 5
        If (paFullPanel Is Nothing) Then
            paFullPanel = New Panel
            paFullPanel.AutoSize = False

            paFullPanel.Size = New Size(530, PANEL_HEIGHT)

            ' The panel starts with the cached visibility; UpdateAccess at the end reapplies the
            ' current ACL.
            paFullPanel.Visible = bParameterActualVisible
            AddHandler paFullPanel.Click, AddressOf Panel_Click

            pbAccessInfo = New PictureBox()
            pbAccessInfo.Size = New Size(30, 16)
            pbAccessInfo.Location = New Point(iStartXPos, 5)
            pbAccessInfo.Image = imAccessImage
            paFullPanel.Controls.Add(pbAccessInfo)

            iStartXPos += 40

            cbSelectedCheckBox = New CheckBox
            cbSelectedCheckBox.AutoSize = True
            cbSelectedCheckBox.Text = ""
            cbSelectedCheckBox.Location = New Point(iStartXPos, 7)
            cbSelectedCheckBox.Checked = bSelected
            AddHandler cbSelectedCheckBox.CheckedChanged, AddressOf cbSelectedCheckBox_CheckedChanged
            paFullPanel.Controls.Add(cbSelectedCheckBox)

            iStartXPos += PANEL_HEIGHT

            laTextControl = New Label()
            laTextControl.AutoSize = True
            laTextControl.Text = Me.ParameterName
            laTextControl.Location = New Point(iStartXPos, 7)
            laTextControl.MaximumSize = New Size(150, laTextControl.Height)
            AddHandler laTextControl.Click, AddressOf Control_Click
            paFullPanel.Controls.Add(laTextControl)

            iStartXPos += 155

            pbParameterNotSet = New PictureBox()
            If (bParameterNotSet) Then
                pbParameterNotSet.Image = My.Resources.document_empty
            Else
                pbParameterNotSet.Image = Nothing
            End If
            pbParameterNotSet.Size = New Size(16, 16)
            pbParameterNotSet.Location = New Point(iStartXPos, 7)
            paFullPanel.Controls.Add(pbParameterNotSet)

            iStartXPos += 20

            ' A combo box is used only for a plain enum without flags, and check boxes only for
            ' flags without a plain enum. If both flags are set, or no enum exists, the text box
            ' or enhanced box branch is taken.
            If (bUseEnum AndAlso (LLEnum IsNot Nothing) AndAlso (Not bUseEnumFlags)) Then 'If LLEnum combobox
                cbComboBoxControl = New ComboBox()
                cbComboBoxControl.DropDownStyle = ComboBoxStyle.DropDownList
                For Each oEnum As Tuple(Of Integer, String, String) In oLLEnum.Enumeration
                    cbComboBoxControl.Items.Add(New ComboBoxItem(oEnum.Item1, oEnum.Item3))
                Next
                cbComboBoxControl.Enabled = bUsedControlEnable


                ' Preselects the item matching the stored value, or the first item when the value
                ' is empty or unmatched. The handler is not attached yet, so this preselection
                ' does not write back into sValue.
                If (sValue IsNot Nothing AndAlso sValue.Length > 0) Then
                    Dim iComboBoxValue As Integer = CType(sValue, Integer)
                    Dim bfound As Boolean = False
                    For Each oCBItem As ComboBoxItem In cbComboBoxControl.Items
                        If (oCBItem.iValue = iComboBoxValue) Then
                            cbComboBoxControl.SelectedItem = oCBItem
                            bfound = True
                            Exit For
                        End If
                    Next
                    If (cbComboBoxControl.Items.Count <> 0 AndAlso Not bfound) Then
                        cbComboBoxControl.SelectedIndex = 0
                    End If
                Else
                    If cbComboBoxControl.Items.Count <> 0 Then
                        cbComboBoxControl.SelectedIndex = 0
                    End If
                End If
                ' If the stored value is not an enum entry and the active layer is writable,
                ' CheckInputValue appends a "Value: n" item and selects it, so the unknown value
                ' stays visible.
                CheckInputValue(sValue)
                cbComboBoxControl.Size = New Size(110, 22)
                cbComboBoxControl.Location = New Point(iStartXPos, 2)
                AddHandler cbComboBoxControl.SelectedIndexChanged, AddressOf ComboBoxControl_SelectedIndexChanged
                paFullPanel.Controls.Add(cbComboBoxControl)

            ElseIf (bUseEnumFlags AndAlso (LLEnum IsNot Nothing) AndAlso (Not bUseEnum)) Then 'If LLEnum flags checkboxx
                liCheckBoxControl = New List(Of CheckBox)
                liCheckBoxText = New List(Of Label)
                For Each oEnum As Tuple(Of Integer, String, String) In LLEnum.Enumeration
                    Dim cbControl As New CheckBox
                    Dim laControl As New Label

                    laControl.AutoSize = True

                    cbControl.Size = New Size(22, 22)
                    cbControl.Tag = oEnum.Item1
                    laControl.Text = oEnum.Item3

                    ' Flag boxes stack below the top row: entry n sits at y = 28 + n * 25, so the
                    ' first is at 28 and the second at 53. Labels sit at x = 70, 4 px lower.
                    cbControl.Location = New Point(iStartXPos, 28 + liCheckBoxControl.Count * PANEL_HEIGHT)
                    laControl.Location = New Point(70, 28 + liCheckBoxControl.Count * PANEL_HEIGHT + 4)

                    cbControl.Enabled = bUsedControlEnable

                    If (sValue IsNot Nothing AndAlso sValue.Length > 0) Then
                        Dim iComboBoxValue As Integer = CType(sValue, Integer)
                        ' The box is checked when its flag bit is set in the stored value. The
                        ' value must be numeric, because CType throws otherwise.
                        cbControl.Checked = (iComboBoxValue And CType(cbControl.Tag, Integer))
                    Else
                        cbControl.Checked = False
                    End If
                    AddHandler cbControl.CheckedChanged, AddressOf CheckBoxControl_CheckedChanged
                    AddHandler laControl.Click, AddressOf Control_Click

                    liCheckBoxControl.Add(cbControl)
                    liCheckBoxText.Add(laControl)

                    paFullPanel.Controls.Add(cbControl)
                    paFullPanel.Controls.Add(laControl)

                    ' The panel grows with each entry to 28 + 25 * count, so three flags give a
                    ' height of 103.
                    paFullPanel.Size = New Size(530, 28 + PANEL_HEIGHT * liCheckBoxControl.Count)
                Next
                CheckInputValue(sValue)

            ElseIf (bUseAsString OrElse bUseAsByteArray) Then
                tbTextBoxControl = New TextBox()

                tbTextBoxControl.Size = New Size(210, 22)
                tbTextBoxControl.Location = New Point(iStartXPos, 3)
                ' Byte-array input needs two hex characters per byte, so SizeInStructBytes 4
                ' allows 8 characters. String input allows one character per byte.
                tbTextBoxControl.MaxLength = IIf(bUseAsByteArray, SizeInStructBytes * 2, SizeInStructBytes)
                tbTextBoxControl.Enabled = bUsedControlEnable

                tbTextBoxControl.Name = Me.ParameterName         'Set Name for the Fehlerlogging

                If (sValue IsNot Nothing AndAlso sValue.Length > 0) Then
                    tbTextBoxControl.Text = sValue
                Else
                    tbTextBoxControl.Text = ""
                End If
                ' Validates the initial text before the handlers are attached, so no _ValidUpdate
                ' from editing fires during construction.
                CheckInputValue(sValue)
                AddHandler tbTextBoxControl.TextChanged, AddressOf TextFieldControl_TextChanged
                AddHandler tbTextBoxControl.KeyPress, AddressOf tbTextBoxControl_KeyPress
                AddHandler tbTextBoxControl.KeyDown, AddressOf tbTextBoxControl_KeyDown
                AddHandler tbTextBoxControl.KeyUp, AddressOf tbTextBoxControl_KeyUp
                AddHandler tbTextBoxControl.Leave, AddressOf tbTextBoxControl_Leave
                ' Both focus events raise _ShowAllowedChars, which receives the current Focused
                ' state to show or hide the allowed-character hint.
                AddHandler tbTextBoxControl.GotFocus, AddressOf tbTextBoxControl_FocusChange
                AddHandler tbTextBoxControl.LostFocus, AddressOf tbTextBoxControl_FocusChange
                paFullPanel.Controls.Add(tbTextBoxControl)

            Else
                tfEnhancedTextFieldControl = New EnhancedTextbox()
                tfEnhancedTextFieldControl.Size = New Size(100, 22)
                tfEnhancedTextFieldControl.Location = New Point(iStartXPos, 3)
                tfEnhancedTextFieldControl._InputDataType = enValueType

                'Set Min and Max
                tfEnhancedTextFieldControl._MaxValue = IIf(MaxValue = 0, Int32.MaxValue, MaxValue)
                ' A zero bound means unbounded for the enhanced box. MaxValue 0 becomes
                ' Int32.MaxValue and MinValue 0 becomes Int32.MinValue, so a range of 0 to 0
                ' accepts any Int32 here.
                tfEnhancedTextFieldControl._MinValue = IIf(MinValue = 0, Int32.MinValue, MinValue)

                tfEnhancedTextFieldControl.Enabled = bUsedControlEnable

                tfEnhancedTextFieldControl.Name = Me.ParameterName         'Set Name for the Fehlerlogging

                AddHandler tfEnhancedTextFieldControl.EventValueExeedsLimits, AddressOf EnhancedValueInValid
                AddHandler tfEnhancedTextFieldControl.EventInputOKClearError, AddressOf EnhancedValueValid

                If (sValue IsNot Nothing AndAlso sValue.Length > 0) Then
                    tfEnhancedTextFieldControl.Text = sValue
                Else
                    ' An empty value is shown as "0", but sValue stays empty until the user edits,
                    ' because TextChanged is attached afterwards.
                    tfEnhancedTextFieldControl.Text = "0"
                End If

                CheckInputValue(sValue)
                AddHandler tfEnhancedTextFieldControl.TextChanged, AddressOf TextFieldControl_TextChanged
                paFullPanel.Controls.Add(tfEnhancedTextFieldControl)
            End If

            iStartXPos += 185
            ' The unit label appears only in numeric and enum modes. In Visual Basic string
            ' comparison, Nothing equals an empty string, so an empty unit is skipped as well.
            If ((Unit <> Nothing) AndAlso (Unit.Length > 0)) AndAlso (Not bUseAsString) AndAlso (Not bUseAsByteArray) Then
                laUnitControl = New Label
                laUnitControl.AutoSize = True
                laUnitControl.Text = "[" + Unit + "]"
                laUnitControl.Location = New Point(iStartXPos, 7)

                'Making New Font
                Dim fnt As New Font("Microsoft Sans Serif", 6.5, FontStyle.Regular)
                laUnitControl.Font = fnt

                paFullPanel.Controls.Add(laUnitControl)
            End If

            iStartXPos += 30

            ' The hint shows the length rule in string mode, for example "min. 2 - max.8", or
            ' "need 8 chars" when both limits match. Byte-array mode shows the byte count. Numeric
            ' mode shows the range unless min equals max or the parameter is a single bit.
            If (bUseAsString OrElse bUseAsByteArray) Then
                laBorderControl = New Label
                laBorderControl.AutoSize = True
                If (bUseAsString) Then
                    If (iMinLength <> iMaxLength) Then
                        laBorderControl.Text = "min. " & iMinLength & " - max." & iMaxLength
                    Else
                        laBorderControl.Text = "need " & iMaxLength & " chars"
                    End If
                ElseIf (bUseAsByteArray) Then
                    laBorderControl.Text = iMaxLength & " Bytes"
                End If

                laBorderControl.Location = New Point(iStartXPos, 7)

                'Making New Font
                Dim fnt As New Font("Microsoft Sans Serif", 6.5, FontStyle.Regular)
                laBorderControl.Font = fnt

                paFullPanel.Controls.Add(laBorderControl)
            Else
                If ((Me.dMin <> Me.dMax) AndAlso (Me.SizeInBits <> 1)) Then
                    laBorderControl = New Label
                    laBorderControl.AutoSize = True
                    laBorderControl.Text = "(" + Me.dMin.ToString + " - " + Me.dMax.ToString + ")"
                    laBorderControl.Location = New Point(iStartXPos, 7)

                    'Making New Font
                    Dim fnt As New Font("Microsoft Sans Serif", 6.5, FontStyle.Regular)
                    laBorderControl.Font = fnt

                    paFullPanel.Controls.Add(laBorderControl)
                End If

            End If

            iStartXPos += 120


            ' Applies the cached ACL state to the newly created controls; Update then forces an
            ' immediate repaint.
            UpdateAccess()
            paFullPanel.Update()
        End If
    End Sub

    ''' <summary>
    ''' Builds the compact selection row once: access icon at 5, selection box at 37, not-set icon
    ''' at 53 and name label at 69. It has no input control, and its visibility comes from the
    ''' cached state without calling UpdateAccess.
    ''' </summary>
    Private Sub GenerateSelectParameter()
        Dim iStartXPos As Integer = 5
        If (paSelectPanel Is Nothing) Then
            paSelectPanel = New Panel
            paSelectPanel.AutoSize = False

            paSelectPanel.Size = New Size(250, PANEL_HEIGHT)
            paSelectPanel.Visible = bParameterActualVisible
            paSelectPanel.Margin = New Padding(0, 0, 0, 0)
            AddHandler paSelectPanel.Click, AddressOf Panel_Click

            pbAccessInfo = New PictureBox()
            pbAccessInfo.Size = New Size(30, 16)
            pbAccessInfo.Location = New Point(iStartXPos, 1)
            pbAccessInfo.Image = imAccessImage
            paSelectPanel.Controls.Add(pbAccessInfo)

            iStartXPos += 32

            cbSelectedCheckBox = New CheckBox
            cbSelectedCheckBox.AutoSize = True
            cbSelectedCheckBox.Text = ""
            cbSelectedCheckBox.Location = New Point(iStartXPos, 3)
            cbSelectedCheckBox.Checked = bSelected
            AddHandler cbSelectedCheckBox.CheckedChanged, AddressOf cbSelectedCheckBox_CheckedChanged
            paSelectPanel.Controls.Add(cbSelectedCheckBox)

            iStartXPos += 16

            pbParameterNotSet = New PictureBox()
            If (bParameterNotSet) Then
                pbParameterNotSet.Image = My.Resources.document_empty
            Else
                pbParameterNotSet.Image = Nothing
            End If
            pbParameterNotSet.Size = New Size(16, 16)
            pbParameterNotSet.Location = New Point(iStartXPos, 2)
            paSelectPanel.Controls.Add(pbParameterNotSet)

            iStartXPos += 16

            laTextControl = New Label()
            laTextControl.AutoSize = True
            laTextControl.Text = Me.ParameterName
            laTextControl.Location = New Point(iStartXPos, 3)
            AddHandler laTextControl.Click, AddressOf Control_Click
            paSelectPanel.Controls.Add(laTextControl)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the input breaks the mode's rules and False when it passes. Text that must
    ''' be an integer but does not parse also returns False, and no colors change in that case.
    ''' Errors are shown only when the active layer is writable.
    ''' </summary>
    Private Function CheckInputValue(sInput As String) As Boolean
        Dim iInput As Integer
        Dim bError As Boolean = False

        ' String mode: the length must lie between MinLength and MaxLength, and every character
        ' code between MinValue and MaxValue. For example, MinValue 32 and MaxValue 126 reject a
        ' tab.
        If (bUseAsString) Then
            If (iMinLength > sInput.Length OrElse
            sInput.Length > iMaxLength) Then
                bError = True
            End If

            If (Not bError) Then
                For Each sChar As Char In sInput.ToCharArray
                    If (Not (MinValue <= AscW(sChar) AndAlso AscW(sChar) <= MaxValue)) Then
                        bError = True
                        Exit For
                    End If
                Next
            End If

        ElseIf (bUseAsByteArray) Then
            ' Byte-array mode: after upper-casing, at most 2 * MaxLength characters, each a hex
            ' digit (codes 48 to 57 or 65 to 70). Shorter text passes here; tbTextBoxControl_Leave
            ' pads it.
            sInput = sInput.ToUpper
            If (sInput.Length > iMaxLength * 2) Then
                bError = True
            End If
            If (Not bError) Then
                For Each sChar As Char In sInput.ToCharArray
                    Dim lAsciiChar As Long = AscW(sChar)
                    If ((65 <= lAsciiChar AndAlso lAsciiChar <= 70) OrElse (48 <= lAsciiChar AndAlso lAsciiChar <= 57)) Then
                    Else
                        bError = True
                        Exit For
                    End If
                Next
            End If
        ElseIf (bUseEnumFlags AndAlso (LLEnum IsNot Nothing)) Then
            If (sInput Is Nothing OrElse sInput.Length = 0) Then
                sInput = "0"
            End If

            ' Removes every enum value whose bits are all present; anything left over is an
            ' unknown flag. With entries 1, 2 and 4, the input 7 leaves 0 and passes, while 9
            ' leaves 8 and fails.
            If (Integer.TryParse(sInput, iInput)) Then  'Substract all enums
                For Each oEnumValue In LLEnum.Enumeration
                    If ((oEnumValue.Item1 And iInput) = oEnumValue.Item1) Then
                        iInput -= oEnumValue.Item1
                    End If
                Next

                If (iInput <> 0) Then
                    bError = True
                End If
            Else
                Return False
            End If
        ElseIf (bUseEnum AndAlso (LLEnum IsNot Nothing)) Then
            Dim bFound As Boolean = False
            If (sInput Is Nothing OrElse sInput.Length = 0) Then
                sInput = "0"
            End If

            ' Plain enum mode: the integer must equal one of the entries. An empty value is
            ' checked as 0.
            If (Integer.TryParse(sInput, iInput)) Then
                For Each oEnumValue In LLEnum.Enumeration
                    If (oEnumValue.Item1 = iInput) Then
                        bFound = True
                    End If
                Next
                If (Not bFound) Then
                    bError = True
                End If
            Else
                Return False
            End If

        Else
            If (sInput Is Nothing OrElse sInput.Length = 0) Then
                sInput = "0"
            End If

            ' Numeric mode: the integer must lie within MinValue and MaxValue inclusive. With both
            ' bounds 0, only 0 passes; a decimal such as "12.5" does not parse and returns False.
            If (Integer.TryParse(sInput, iInput)) Then
                If (Not (MinValue <= iInput AndAlso iInput <= MaxValue)) Then
                    bError = True
                End If
            Else
                Return False
            End If
        End If

        If (bError) Then
            ' Error display needs a known active layer whose ACL shares a bit with Write. The
            ' combo box gets a synthetic item holding the bad value, and flag check boxes get no
            ' marking.
            If (enActiveLayer <> Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.UNKNOWN AndAlso (dicAccess(enActiveLayer) And enACL_Layout.Write)) Then
                If (tbTextBoxControl IsNot Nothing) Then
                    tbTextBoxControl.BackColor = colBackError
                ElseIf (tfEnhancedTextFieldControl IsNot Nothing) Then
                    tfEnhancedTextFieldControl.BackColor = colBackError
                ElseIf (cbComboBoxControl IsNot Nothing) Then
                    Dim oComboBoxItem As New ComboBoxItem(iInput, ("Value: " + sInput))
                    cbComboBoxControl.Items.Add(oComboBoxItem)
                    cbComboBoxControl.SelectedItem = oComboBoxItem
                ElseIf (liCheckBoxControl IsNot Nothing AndAlso liCheckBoxControl.Count > 0) Then
                End If
            End If
        Else
            ' On success only the plain text box resets its color and reports valid. The other
            ' controls keep their current appearance.
            If (tbTextBoxControl IsNot Nothing) Then
                tbTextBoxControl.BackColor = colBackNoError
                RaiseEvent _ValidUpdate(tbTextBoxControl.Name, True)
            End If
        End If

        Return bError
    End Function

    ''' <summary>
    ''' Ctrl+C, X, V and A detach the KeyPress filter so the control characters these shortcuts
    ''' produce are not rejected. tbTextBoxControl_KeyUp reattaches it for the same keys.
    ''' </summary>
    Private Sub tbTextBoxControl_KeyDown(sender As Object, e As KeyEventArgs)
        If (e.KeyData = (Keys.Control Or Keys.C) OrElse
            e.KeyData = (Keys.Control Or Keys.X) OrElse
            e.KeyData = (Keys.Control Or Keys.V) OrElse
            e.KeyData = (Keys.Control Or Keys.A)) Then
            RemoveHandler tbTextBoxControl.KeyPress, AddressOf tbTextBoxControl_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' Filters typing in the text box. Backspace, '.' and Enter pass unchecked. Any other key marks
    ''' the parameter as set, and in byte-array or string mode it is accepted or swallowed with a
    ''' 250 ms red flash.
    ''' </summary>
    Private Sub tbTextBoxControl_KeyPress(sender As Object, e As KeyPressEventArgs)
        Select Case e.KeyChar
            Case ControlChars.Back
                Exit Sub
            Case "."c
                Exit Sub
            Case ControlChars.Cr
                Exit Sub
            Case Else
                ParameterNotSet = False
                If (bUseAsByteArray) Then
                    ' Hex input is upper-cased as typed, so "a" is entered as "A" and passes the
                    ' hex range check.
                    e.KeyChar = Char.ToUpper(e.KeyChar)
                    Dim lAsciiChar As Long = AscW(e.KeyChar)
                    If ((65 <= lAsciiChar AndAlso lAsciiChar <= 70) OrElse (48 <= lAsciiChar AndAlso lAsciiChar <= 57)) Then
                        If tEffectTimer IsNot Nothing Then
                            tEffectTimer.Enabled = False
                            RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                            tEffectTimer.Dispose()
                            tEffectTimer = Nothing
                        End If
                        tbTextBoxControl.BackColor = colBackNoError
                    Else
                        e.Handled = True
                        ' A fresh timer is created for every rejected key, so each rejection
                        ' restarts the full 250 ms flash.
                        If (tEffectTimer Is Nothing) Then
                            tEffectTimer = New Timer
                            tEffectTimer.Interval = 250
                            AddHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                        Else
                            tEffectTimer.Enabled = False
                            RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                            tEffectTimer.Dispose()
                            tEffectTimer = Nothing
                            tEffectTimer = New Timer
                            tEffectTimer.Interval = 250
                            AddHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                        End If
                        tEffectTimer.Start()
                        tbTextBoxControl.BackColor = colBackError
                    End If
                ElseIf (bUseAsString) Then
                    'Displayed Values
                    If (dMin <= AscW(e.KeyChar) AndAlso AscW(e.KeyChar) <= dMax) Then
                        If tEffectTimer IsNot Nothing Then
                            tEffectTimer.Enabled = False
                            RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                            tEffectTimer.Dispose()
                            tEffectTimer = Nothing
                        End If
                        tbTextBoxControl.BackColor = colBackNoError
                    Else
                        e.Handled = True
                        If (tEffectTimer Is Nothing) Then
                            tEffectTimer = New Timer
                            tEffectTimer.Interval = 250
                            AddHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                        Else
                            tEffectTimer.Enabled = False
                            RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                            tEffectTimer.Dispose()
                            tEffectTimer = Nothing
                            tEffectTimer = New Timer
                            tEffectTimer.Interval = 250
                            AddHandler tEffectTimer.Tick, AddressOf tTimer_Tick
                        End If
                        tEffectTimer.Start()
                        tbTextBoxControl.BackColor = colBackError
                    End If
                End If
        End Select
    End Sub

    Private Sub tbTextBoxControl_KeyUp(sender As Object, e As KeyEventArgs)
        If (e.KeyData = (Keys.Control Or Keys.C) OrElse
                    e.KeyData = (Keys.Control Or Keys.X) OrElse
                    e.KeyData = (Keys.Control Or Keys.V) OrElse
                    e.KeyData = (Keys.Control Or Keys.A)) Then
            AddHandler tbTextBoxControl.KeyPress, AddressOf tbTextBoxControl_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' One-shot: restores the normal background, then stops, detaches and discards the timer so the
    ''' next rejection creates a new one.
    ''' </summary>
    Private Sub tTimer_Tick(sender As Object, e As System.EventArgs)
        tbTextBoxControl.BackColor = colBackNoError
        tEffectTimer.Enabled = False
        RemoveHandler tEffectTimer.Tick, AddressOf tTimer_Tick
        tEffectTimer.Dispose()
        tEffectTimer = Nothing
    End Sub

    ''' <summary>
    ''' Padding with leading zeros completes a short hex entry, so "A1" with MaxLength 2 becomes
    ''' "00A1". Setting Text also fires TextChanged, which updates sValue. Text longer than 2 *
    ''' MaxLength is not truncated and fails validation.
    ''' </summary>
    Private Sub tbTextBoxControl_Leave(sender As Object, e As System.EventArgs)
        Dim tbCast As TextBox = CType(sender, TextBox)

        If bUseAsByteArray AndAlso tbCast.Text.Length <> iMaxLength * 2 Then
            tbCast.Text = tbCast.Text.PadLeft(iMaxLength * 2, "0")
        End If

        ' CheckInputValue returns True on error, so False here means valid.
        If (Not CheckInputValue(tbCast.Text)) Then
            RaiseEvent _ValidUpdate(tbCast.Name, True)
            tbTextBoxControl.BackColor = colBackNoError
        Else
            RaiseEvent _ValidUpdate(tbCast.Name, False)
            tbTextBoxControl.BackColor = colBackError
        End If
    End Sub

    ''' <summary>
    ''' Routes clicks on labels to the panel click, so clicking a name behaves like clicking the
    ''' row.
    ''' </summary>
    Private Sub Control_Click(sender As Object, e As System.EventArgs)
        If (paFullPanel IsNot Nothing) Then
            Panel_Click(paFullPanel, e)
        ElseIf (paSelectPanel IsNot Nothing) Then
            Panel_Click(paSelectPanel, e)
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to the panel's parent, which makes an active input control lose focus and fire
    ''' its Leave validation. The panel must be hosted in a parent control.
    ''' </summary>
    Private Sub Panel_Click(sender As Object, e As System.EventArgs)
        With CType(sender, Control)
            .Parent.Focus()
        End With
    End Sub

    ''' <summary>
    ''' Uses the text box's Focused state, so the same handler signals show on focus gain and hide
    ''' on focus loss.
    ''' </summary>
    Private Sub tbTextBoxControl_FocusChange(sender As Object, e As System.EventArgs)
        RaiseEvent _ShowAllowedChars(tbTextBoxControl.Focused, bUseAsByteArray, CInt(MinValue), CInt(MaxValue))
    End Sub

#End Region


End Class
End Namespace
