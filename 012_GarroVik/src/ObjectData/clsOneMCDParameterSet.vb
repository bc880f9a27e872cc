Imports System.Windows.Forms
Imports System.Linq
Imports GarroVik.Communication.ZipLib.Zip
Imports GarroVik.ObjectData.MotherParameterSet
Imports System.Drawing
Imports GarroVik.Communication.Communication
Imports GarroVik.Logging
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.Logging
Imports GarroVik.SRG
Imports GarroVik.UserControls
Imports GarroVik.UserControls.EnhancedTextbox

Namespace ObjectData
    ''' <summary>
    ''' A parameter set is an ordered list of parameters. The first items, totalling iHeadSize
    ''' bytes, form the header, and list order is also the order of the bytes in the uploaded or
    ''' downloaded image.
    ''' </summary>
    Public Class clsOneMCDParameterSet
        Inherits List(Of LOGICdriveParameter)

        ''' <summary>
        ''' Written as the first field of a factory header by GenerateFactoryHeader.
        ''' </summary>
        Const C_MAGICNUMBER_LOGICDRIVE As Integer = &HBABE

#Region "Controls"
        Private btoUpload As Button
        Private btoDownload As Button
        Private paParameterPanel As Panel
        Private paHeadPanel As Panel
        Private cbOverwriteProtection As CheckBox
#End Region

#Region "Members"
        ''' <summary>
        ''' The enhanced Label holding the chosen data-set (Factory or Adaptive)
        ''' </summary>
        ''' <remarks></remarks>
        Private elLabel As EnhancedLabel
        ''' <summary>
        ''' The Parameter Control Professional dialoge is generated to work with this object
        ''' </summary>
        ''' <remarks></remarks>
        Private oListmember As LOGICdriveParameter
        ''' <summary>
        ''' Kind of parameter definition (Factory or Adaptive)
        ''' </summary>
        ''' <remarks></remarks>
        Private eKind As EnumParameterKind = EnumParameterKind.Undefined
        ''' <summary>
        ''' Action to execute when uploading data
        ''' </summary>
        ''' <remarks></remarks>
        Private sUpload As MotherParameterSet.sUpload
        ''' <summary>
        ''' Action to execute when downloading data
        ''' </summary>
        ''' <remarks></remarks>
        Private sDownload As MotherParameterSet.sDownload
        ''' <summary>
        ''' LogicDrive FW Version
        ''' </summary>
        ''' <remarks></remarks>
        Private vVersion As Version
        ''' <summary>
        ''' Dictionary of different LOGICdrive system Types for adaptive definition sets
        ''' </summary>
        ''' <remarks></remarks>
        Private dParameterListAdaptive As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet)
        ''' <summary>
        ''' Dictionary of different LOGICdrive system Types for factory definition sets
        ''' </summary>
        ''' <remarks></remarks>
        Private dParameterListFactory As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, MotherParameterSet)
        ''' <summary>
        ''' LogicDrive System Type
        ''' </summary>
        ''' <remarks></remarks>
        Private sSystemTypeAdaptive As Global.GarroVik.Communication.Base.DataTypes.EDevice
        ''' <summary>
        ''' LogicDrive System Type
        ''' </summary>
        ''' <remarks></remarks>
        Private sSystemTypeFactory As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType
        ''' <summary>
        ''' Access mode (single or multi slave)
        ''' </summary>
        ''' <remarks></remarks>
        Private enParameterMode As EnumParameterMode
        ''' <summary>
        ''' Language to display the parameter in
        ''' </summary>
        ''' <remarks></remarks>
        Private eLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.English
        ''' <summary>
        ''' The safety state or safety level of the desired device
        ''' </summary>
        ''' <remarks></remarks>
        Private iSafe As Integer
        ''' <summary>
        ''' Size of the data-set in Bytes
        ''' </summary>
        ''' <remarks></remarks>
        Private inDataSize As Integer
        ''' <summary>
        ''' The length of the date header in byte
        ''' </summary>
        ''' <remarks></remarks>
        Private inHeadSize As Integer
        ''' <summary>
        ''' Flag for special mode during parameter action with single <see cref="clsSlaveObject">clsSlaveObject</see> devices.
        ''' </summary>
        ''' <remarks></remarks>
        Private bSpezialModeParameterize As Boolean = False
        ''' <summary>
        ''' Flag whether no slave is connected and the software is in offline work mode
        ''' </summary>
        Private bOfflineMode As Boolean = False
        ''' <summary>
        ''' PArameter write protection ignorance list
        ''' </summary>
        Private bWriteProdectionIgnor As Boolean = False
        ''' <summary>
        ''' Lookup table for parameters for fast direct access to individual parameter
        ''' Key: Hardware ID
        ''' Value: LOGICdrive Parameter
        ''' </summary>
        Private dictParameterReference As Dictionary(Of Integer, LOGICdriveParameter) = New Dictionary(Of Integer, LOGICdriveParameter)
        ''' <summary>
        ''' Lookup table for parameters for fast direct access to individual parameter
        ''' Key: Hardware ID
        ''' Value: LOGICdrive Parameter
        ''' </summary>
        Property ParameterReference As Dictionary(Of Integer, LOGICdriveParameter)
            Get
                Return dictParameterReference
            End Get
            Set(value As Dictionary(Of Integer, LOGICdriveParameter))
                dictParameterReference = value
            End Set
        End Property

        Dim sIgnoreWriteProtectionToolTipText As String = ""
        Dim sWriteProtectedToolTipText As String = ""

        Dim oUploadImage As Image = Nothing
        Dim oDownloadImage As Image = Nothing

        Dim oWriteProtectedToolTip As New ToolTip

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates new <see cref="clsOneMCDParameterSet">clsOneMCDParameterSet</see> instance
        ''' </summary>
        ''' <param name="iSafe"></param>
        ''' <param name="eKind"></param>
        ''' <param name="eLanguage"></param>
        ''' <param name="upload"></param>
        ''' <param name="download"></param>
        ''' <param name="vVersion"></param>
        ''' <param name="ParameterListAdaptive"></param>
        ''' <param name="ParameterListFactory"></param>
        ''' <param name="sSystemTypeAdaptive"></param>
        ''' <param name="sSystemTypeFactory"></param>
        ''' <param name="enParameterMode"></param>
        ''' <remarks></remarks>
        Sub New(ByVal iSafe As Integer, _
                ByVal eKind As EnumParameterKind, _
                ByVal eLanguage As clsCultureSettings.enLanguage, _
                ByVal upload As MotherParameterSet.sUpload, _
                ByVal download As MotherParameterSet.sDownload, _
                ByVal vVersion As Version, _
                ByVal ParameterListAdaptive As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet), _
                ByVal ParameterListFactory As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, MotherParameterSet), _
                ByVal sSystemTypeAdaptive As Global.GarroVik.Communication.Base.DataTypes.EDevice, _
                ByVal sSystemTypeFactory As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, _
                ByVal enParameterMode As EnumParameterMode, _
                ByVal oUploadImage As Image, _
                ByVal oDownloadImage As Image, _
                ByVal sIgnoreWriteProtectionToolTipText As String, _
                ByVal sWriteProtectedToolTipText As String)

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

            If eKind = EnumParameterKind.Adaptive Then
                ' The dictionary indexer throws KeyNotFoundException if there is no definition for
                ' this system type. With a kind of Undefined, nothing is built and the list stays
                ' empty.
                iDataSize = ParameterListAdaptive(sSystemTypeAdaptive).generateParameterSize(vVersion)
                iHeadSize = ParameterListAdaptive(sSystemTypeAdaptive).generateHeadSize()
                bWriteProdectionIgnor = ParameterListAdaptive(sSystemTypeAdaptive).isWriteProtectionNeeded(vVersion)

                ' Passing False here still yields defaults, because the list is empty at
                ' construction and no old image exists.
                GenerateParameterAdaptive(False)
            ElseIf eKind = EnumParameterKind.Factory Then
                iDataSize = ParameterListFactory(sSystemTypeFactory).generateParameterSize(vVersion)
                iHeadSize = ParameterListFactory(sSystemTypeFactory).generateHeadSize()
                bWriteProdectionIgnor = ParameterListFactory(sSystemTypeFactory).isWriteProtectionNeeded(vVersion)

                GenerateParameterFactory(False)
            End If
        End Sub

        ''' <summary>
        ''' Stores the panels and draws into them. The other drawing routines use these stored
        ''' panels.
        ''' </summary>
        Public Sub DrawMe(ByRef paParameterPanel As Panel, _
                          ByRef paHeadPanel As Panel)
            'Setup the panel to draw in
            Me.paParameterPanel = paParameterPanel
            Me.paHeadPanel = paHeadPanel
            If eKind = EnumParameterKind.Adaptive Then
                'Draw Headline
                DrawHeadLine()
                'Draw All Parameter
                DrawParameter()
            ElseIf eKind = EnumParameterKind.Factory Then
                DrawHeadLine()

                'Factory offset:
                DrawParameter(150)
            End If
        End Sub

        ''' <summary>
        ''' Disable the access level preventing for parameterisation (<paramref name="bSingelSlaveParameterize"/> should be set to TRUE)
        ''' </summary>
        ''' <param name="bSingelSlaveParameterize">State of the parameterisation</param>
        Public Sub SetSpecialModeActive(ByVal bSingelSlaveParameterize As Boolean, Optional ByVal bOfflineMode As Boolean = False)
            ' Must be called before DrawMe to take effect. Button visibility, locks and checkbox
            ' placement are all read at draw time.
            Me.bSpezialModeParameterize = bSingelSlaveParameterize
            Me.bOfflineMode = bOfflineMode
        End Sub

        ''' <summary>
        ''' Assumes the first four items are major version, minor version, data size and CRC. The
        ''' CRC stays 0, because adaptive images get no CRC calculation.
        ''' </summary>
        Public Sub GenerateAdaptiveHeader()
            'Modify version
            Item(0).TextFieldControl.Text = vVersion.Major
            Item(1).TextFieldControl.Text = vVersion.Minor

            'Set Data-size
            Item(2).TextFieldControl.Text = iDataSize

            'Calculate CRC
            Item(3).TextFieldControl.Text = "0"
        End Sub

        ''' <summary>
        ''' Fills the 13 factory header fields, which must be the first 13 items. For example, with
        ''' iDataSize 100 and iHeadSize 20, the data length is 98 and the parameter size is 78. The
        ''' CRC fields are set to 0 here. When the image is built, only items typed CRC_Header or
        ''' CRC_Overall get a computed value.
        ''' </summary>
        Public Sub GenerateFactoryHeader()
            'Magic Number:
            Item(0).TextFieldControl.Text = C_MAGICNUMBER_LOGICDRIVE

            'Data Length:
            Item(1).TextFieldControl.Text = (iDataSize - 2)

            'CRC-Header
            Item(2).TextFieldControl.Text = "0"

            'spare:
            Item(3).TextFieldControl.Text = &HFF

            'Version:
            Item(4).TextFieldControl.Text = vVersion.Major
            Item(5).TextFieldControl.Text = vVersion.Minor

            Item(6).TextFieldControl.Text = "0"
            Item(7).TextFieldControl.Text = "0"

            'Head size:
            Item(8).TextFieldControl.Text = iHeadSize

            'Parameter size:
            Item(9).TextFieldControl.Text = iDataSize - iHeadSize - 2

            'CRC-Parameter
            Item(10).TextFieldControl.Text = "0"

            'Overall CRC
            Item(11).TextFieldControl.Text = "0"
            Item(12).TextFieldControl.Text = "0"
        End Sub

        ''' <summary>
        ''' With bVisible True, only checkboxes of writable items are shown, unless special mode or
        ''' the override makes protected ones selectable as well. With False, all checkboxes are
        ''' hidden. Or evaluates every operand, so bOverride is read on each pass.
        ''' </summary>
        Public Sub setChosenCheckBoxVisible(ByVal bVisible As Boolean)
            For Each oItem In Me
                oItem.bShowChosenCheckBox = bVisible

                ' Control becomes visible if the parameter is uploaded, writeable (parameter became uploaded) or write protected but system is in spezial mode or has writeprotection overwrite 
                If bVisible Then
                    If Not oItem.ChosenCheckBox Is Nothing AndAlso (oItem.WriteProtectionEnum = EnumWriteProtection.No Or bSpezialModeParameterize Or bOverride) Then
                        oItem.ChosenCheckBox.Visible = bVisible
                    End If
                Else
                    ' Hide checkbox if bVisible is false
                    If Not oItem.ChosenCheckBox Is Nothing Then oItem.ChosenCheckBox.Visible = bVisible
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets the text of every item with this hardware ID, not just the first. If no item
        ''' matches, nothing happens.
        ''' </summary>
        Public Sub setParameterOverID(ByVal iHardwareID As Integer, ByVal iValue As String)
            For Each oItem In Me
                If oItem.iHardwareID = iHardwareID Then oItem.TextFieldControl.Text = iValue
            Next
        End Sub

        ''' <summary>
        ''' Queries the reference to the specified parameter ID
        ''' </summary>
        Public Sub getParameterOverID(ByVal iHardwareID As Integer, ByRef oPara As LOGICdriveParameter)
            For Each oItem In Me
                If oItem.iHardwareID = iHardwareID Then
                    oPara = oItem
                    Exit Sub
                End If
            Next
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Dictionary of different LOGICdrive system Types for adaptive definition sets
        ''' </summary>
        ''' <value>LogicDrive system type definitions for adaptive parameters (dictionary of enumeration with definition)</value>
        ''' <returns>List of LogicDrive system type definitions for adaptive parameters (dictionary of enumeration with definition)</returns>
        ''' <remarks></remarks>
        Property ParameterListAdaptive As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet)
            Get
                Return Me.dParameterListAdaptive
            End Get
            Set(ByVal value As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet))
                Me.dParameterListAdaptive = value
            End Set
        End Property
        ''' <summary>
        ''' Dictionary of different LOGICdrive system Types for factory definition sets
        ''' </summary>
        ''' <value>LogicDrive system type definitions for factory parameters (dictionary of enumeration with definition)</value>
        ''' <returns>List of LogicDrive system type definitions for factory parameters (dictionary of enumeration with definition)</returns>
        ''' <remarks></remarks>
        Property ParameterListFactory As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, MotherParameterSet)
            Get
                Return Me.dParameterListFactory
            End Get
            Set(ByVal value As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, MotherParameterSet))
                Me.dParameterListFactory = value
            End Set
        End Property
        ''' <summary>
        ''' LogicDrive system type
        ''' </summary>
        ''' <value>LogicDrive system type</value>
        ''' <returns>The LogicDrive system type</returns>
        ''' <remarks></remarks>
        Property SystemTypeAdaptive As Global.GarroVik.Communication.Base.DataTypes.EDevice
            Get
                Return Me.sSystemTypeAdaptive
            End Get
            Set(ByVal value As Global.GarroVik.Communication.Base.DataTypes.EDevice)
                Me.sSystemTypeAdaptive = value
            End Set
        End Property
        ''' <summary>
        ''' LogicDrive system type
        ''' </summary>
        ''' <value>LogicDrive system type</value>
        ''' <returns>The LogicDrive system type</returns>
        ''' <remarks></remarks>
        Property SystemTypeFactory As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType
            Get
                Return Me.sSystemTypeFactory
            End Get
            Set(ByVal value As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType)
                Me.sSystemTypeFactory = value
            End Set
        End Property
        ''' <summary>
        ''' Access mode (single or multi slave)
        ''' </summary>
        ''' <value>Access mode (single or multi slave)</value>
        ''' <returns>Access mode (single or multi slave)</returns>
        ''' <remarks></remarks>
        Property ParameterMode As EnumParameterMode
            Get
                Return Me.enParameterMode
            End Get
            Set(ByVal value As EnumParameterMode)
                Me.enParameterMode = value
            End Set
        End Property
        ''' <summary>
        ''' Kind of parameter definition (Factory or Adaptive)
        ''' </summary>
        ''' <value>Kind of parameter definition to be set (Factory or Adaptive)</value>
        ''' <returns>The kind of parameter definition (Factory or Adaptive)</returns>
        ''' <remarks></remarks>
        Public Property ParameterKind() As EnumParameterKind
            Get
                Return Me.eKind
            End Get
            Set(ByVal value As EnumParameterKind)
                Me.eKind = value
            End Set
        End Property
        ''' <summary>
        ''' LogicDrive FW version
        ''' </summary>
        ''' <value>LogicDrive FW version</value>
        ''' <returns>LogicDrive FW version</returns>
        ''' <remarks></remarks>
        Public Property sVersion() As Version
            Get
                Return Me.vVersion
            End Get
            Set(ByVal value As Version)
                Me.vVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Size of the data-set in Bytes
        ''' </summary>
        ''' <value>Size of the data-set in Bytes</value>
        ''' <returns>Size of the data-set in Bytes</returns>
        ''' <remarks></remarks>
        Property iDataSize() As Integer
            Get
                Return Me.inDataSize
            End Get
            Set(ByVal value As Integer)
                Me.inDataSize = value
            End Set
        End Property
        ''' <summary>
        ''' The length of the data header in Byte
        ''' </summary>
        ''' <value>length of the data header</value>
        ''' <returns>Head size in Byte</returns>
        ''' <remarks></remarks>
        Property iHeadSize() As Integer
            Get
                Return Me.inHeadSize
            End Get
            Set(ByVal value As Integer)
                Me.inHeadSize = value
            End Set
        End Property

        ''' <summary>
        ''' False while the override checkbox does not exist, which is the case until DrawHeadLine
        ''' runs with write protection needed. Until then the setter has no effect.
        ''' </summary>
        Property bOverride As Boolean
            Get
                If cbOverwriteProtection Is Nothing Then Return False

                Return cbOverwriteProtection.Checked
            End Get
            Set(ByVal value As Boolean)
                If Not cbOverwriteProtection Is Nothing Then cbOverwriteProtection.Checked = value
            End Set
        End Property

#End Region

#Region "PrivateMethods"

        Private Sub Upload_Click(ByVal sender As Object, ByVal e As EventArgs)
            sUpload(sender, e)
        End Sub

        Private Sub Download_Click(ByVal sender As Object, ByVal e As EventArgs)
            sDownload(sender, e)
        End Sub

        Private Sub paParameterPanel_Click(sender As Object, e As EventArgs)
            paParameterPanel.Focus()
        End Sub

        Private Sub paHeadPanel_Click(sender As Object, e As EventArgs)
            paHeadPanel.Focus()
        End Sub

        ''' <summary>
        ''' Change the Look of the ingnore write protection option
        ''' </summary>
        Private Sub cbOverwriteprotection_CheckChanged(sender As Object, e As EventArgs)
            ' Perform ColorChange
            If cbOverwriteProtection.Checked Then
                cbOverwriteProtection.BackColor = Color.Red
                cbOverwriteProtection.ForeColor = Color.Black
            Else
                ' Back to the panel's own background color, matching the panel color set in
                ' DrawHeadLine.
                cbOverwriteProtection.BackColor = Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(192, Byte))
                cbOverwriteProtection.ForeColor = Color.Black
            End If

            ' Redrawing the parameter
            paParameterPanel.SuspendLayout()
            If eKind = EnumParameterKind.Adaptive Then
                Me.paParameterPanel.Controls.Clear()
                Me.paHeadPanel.Controls.Clear()
                ' Draw Headline
                Me.DrawHeadLine()
                ' Draw All Parameter
                Me.DrawParameter()
            ElseIf eKind = EnumParameterKind.Factory Then
                Me.paParameterPanel.Controls.Clear()
                Me.paHeadPanel.Controls.Clear()
                ' Draw Headline
                Me.DrawHeadLine()

                ' Draw All Parameter
                ' Factory offset:
                Me.DrawParameter(150)
            End If
            paParameterPanel.ResumeLayout(True)
        End Sub

        ''' <summary>
        ''' Generates the Adaptive Parameterlist
        ''' </summary>
        ''' <remarks></remarks>
        Sub GenerateParameterAdaptive(ByVal bDiscardParmeter As Boolean)

            ' Remove Current Setting and use the Default?
            ' Does the current List have valid Parameters?
            CreatNewListMember(ParameterListAdaptive(sSystemTypeAdaptive).liParameterSet, bDiscardParmeter)

        End Sub

        ''' <summary>
        ''' Generates the Factory Parameterlist
        ''' </summary>
        ''' <remarks></remarks>
        Sub GenerateParameterFactory(ByVal bDiscardParmeter As Boolean)
            CreatNewListMember(ParameterListFactory(sSystemTypeFactory).liParameterSet, bDiscardParmeter)
        End Sub

        ''' <summary>
        ''' Creates a List member out of the given Parameterlist
        ''' </summary>
        ''' <param name="liParameterSet">
        ''' List of Parameters
        ''' </param>
        ''' <param name="bDiscardParamter">
        '''    True: Use the Default
        '''    False: Use the Currently filled Parameter
        ''' </param>
        ''' <remarks></remarks>
        Private Sub CreatNewListMember(ByVal liParameterSet As List(Of MotherParameterSet.sParameterSet), ByVal bDiscardParmeter As Boolean)
            ' Remove Current Setting and use the Default?

            ' Does the current List have valid Parameters?
            Dim aParameter(0) As Byte
            Dim iMaxLengthDropDown As Integer = 0
            If Not bDiscardParmeter Then
                ' This must run before Clear(), because it reads the current items. On the first
                ' call, from the constructor, the list is still empty, so the image comes back
                ' empty and the defaults are kept.
                ParseDataToAByteArray(aParameter)
            End If

            Clear()

            For Each oItemX In liParameterSet
                'Only accept parameter created for current FW version
                If ((oItemX.vVersion.Major = vVersion.Major And oItemX.vVersion <= vVersion) Or oItemX.vVersion = MotherParameterSet.C_HEADER_VERSION) Then
                    'Add a group
                    If oItemX.iGroupID <> -1 Then
                        Dim tfMother As EnhancedTextbox
                        Dim cbMotherCheckbox As New CheckBox
                        ' Mother Property
                        oListmember = New LOGICdriveParameter
                        oListmember.ChosenCheckBox = New System.Windows.Forms.CheckBox
                        oListmember.bShowChosenCheckBox = False

                        oListmember.enGroupType = oItemX.enGroupType
                        oListmember.bMotherParameter = True
                        ' Set Props which are nessesary for group mother
                        ' because we have to define the ID and show it in the textbox
                        oListmember.Verify = oItemX.enumVerify
                        oListmember.ID = oItemX.iVerifyID
                        oListmember.DataSize = oItemX.enumDataSize
                        oListmember.iHardwareID = oItemX.iHardwareID
                        oListmember.ParameterTypEnum = oItemX.enumParameterType

                        ' We every thing from the Mother to the first Child
                        cbMotherCheckbox = oListmember.ChosenCheckBox
                        oListmember.bShowGroupElement = False
                        oListmember.WriteProtectionEnum = oItemX.enumWriteProtection


                        ' ... Textfield ...
                        oListmember.TextFieldControl = New EnhancedTextbox()
                        ' 1. Set target Datatype and other paraemeters first of all
                        ' of course I can only say that here. I know what I'm doing
                        oListmember.TextFieldControl._InputDataType = oItemX.eType

                        ' if there is a convert function defined I must take it into account
                        If oItemX.sConvertFunction IsNot Nothing Then
                            ' With a convert function, the limits and the shown value are in
                            ' converted units with three decimals. The second argument False
                            ' converts from the raw value to the displayed value, and True
                            ' converts back, as the conversions below do.
                            oListmember.TextFieldControl._NumericPrecision = 3

                            Dim x As Double = oItemX.iDefaultValue

                            oListmember.TextFieldControl._MaxValue = oItemX.sConvertFunction(oItemX.iMax, False)
                            oListmember.TextFieldControl._MinValue = oItemX.sConvertFunction(oItemX.iMin, False)

                            ' convert display value from int back to coded value and check for min./max. limitations and assure physical ranges only
                            x = oItemX.sConvertFunction(oItemX.iDefaultValue, False)
                            oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, x), oListmember.TextFieldControl._MaxValue).ToString
                        Else
                            oListmember.TextFieldControl._MaxValue = oItemX.iMax
                            oListmember.TextFieldControl._MinValue = oItemX.iMin

                            ' convert display value from int back to coded value and check for min./max. limitations and assure physical ranges only
                            oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, oItemX.iDefaultValue), oListmember.TextFieldControl._MaxValue)
                        End If

                        tfMother = oListmember.TextFieldControl
                        Add(oListmember)

                        'Add all subvalues
                        For i = 0 To oItemX.liParameterChildren.Count - 1
                            oListmember = New LOGICdriveParameter
                            oListmember.TextControl = New Label
                            oListmember.Eligibility = oItemX.liParameterChildren(i).enEligibility
                            oListmember.DataSize = oItemX.liParameterChildren(i).enumDataSize
                            oListmember.ParameterTypEnum = oItemX.liParameterChildren(i).enumParameterType
                            oListmember.Verify = oItemX.liParameterChildren(i).enumVerify
                            oListmember.WriteProtectionEnum = oItemX.enumWriteProtection
                            oListmember.iHardwareID = oItemX.liParameterChildren(i).iHardwareID
                            oListmember.bShowComboBox = oItemX.liParameterChildren(i).bShowComboBox
                            oListmember.aShowComboBox = oItemX.liParameterChildren(i).aShowComboBox

                            oListmember.bShowGroupElement = True
                            If oItemX.liParameterChildren(i).bShowComboBox Then
                                oListmember.ComboBox = New ComboBox
                                ' reset max lengeth for every combobox
                                iMaxLengthDropDown = oListmember.ComboBox.Width - 20

                                oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                                oListmember.ComboBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes

                                ' add content to combobox
                                For Each oComboboxItem In oItemX.liParameterChildren(i).aShowComboBox
                                    oListmember.ComboBox.Items.Add(oComboboxItem)
                                    ' get the max lengeth to adjust the drop-down comboboxwidth corresposndentidly
                                    If iMaxLengthDropDown < TextRenderer.MeasureText(oComboboxItem.sDisplayedText, oListmember.ComboBox.Font).Width Then
                                        iMaxLengthDropDown = TextRenderer.MeasureText(oComboboxItem.sDisplayedText, oListmember.ComboBox.Font).Width
                                    End If
                                Next
                                ' adjust the drop-down combobox width
                                oListmember.ComboBox.DropDownWidth = iMaxLengthDropDown

                                oListmember.iBitSignificance = oItemX.liParameterChildren(i).iBitSignificance

                                oListmember.tfGroup = tfMother
                            Else
                                ' Only German and English are handled. With any other language,
                                ' the label text and the value checkbox stay unset.
                                If eLanguage = clsCultureSettings.enLanguage.German Then
                                    oListmember.ShowValueCheckBox = New LOGICdriveParameter.sCheckBoxElement(oItemX.liParameterChildren(i).sTextGerman, oItemX.liParameterChildren(i).iBitSignificance, oItemX.liParameterChildren(i).enEligibility, tfMother)
                                ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                                    oListmember.ShowValueCheckBox = New LOGICdriveParameter.sCheckBoxElement(oItemX.liParameterChildren(i).sTextEnglish, oItemX.liParameterChildren(i).iBitSignificance, oItemX.liParameterChildren(i).enEligibility, tfMother)
                                End If
                                oListmember.tfGroup = tfMother
                            End If

                            If eLanguage = clsCultureSettings.enLanguage.German Then
                                oListmember.TextControl.Text = oItemX.liParameterChildren(i).sTextGerman
                            ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                                oListmember.TextControl.Text = oItemX.liParameterChildren(i).sTextEnglish
                            End If

                            ' ... Textfield ...
                            oListmember.TextFieldControl = New EnhancedTextbox()
                            ' 1. Set target Datatype and other paraemeters first of all
                            ' of course I can only say that here. I know what I'm doing
                            oListmember.TextFieldControl._InputDataType = oItemX.liParameterChildren(i).eType

                            oListmember.TextFieldControl._MaxValue = oItemX.liParameterChildren(i).iMax
                            oListmember.TextFieldControl._MinValue = oItemX.liParameterChildren(i).iMin
                            ' Children start from the group's default value, oItemX.iDefaultValue,
                            ' and not from a default of their own.
                            oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, oItemX.iDefaultValue), oItemX.iDefaultValue)

                            If Not cbMotherCheckbox Is Nothing Then
                                oListmember.ChosenCheckBox = cbMotherCheckbox
                                oListmember.bShowChosenCheckBox = False
                                cbMotherCheckbox = Nothing
                            Else
                                oListmember.ChosenCheckBox = Nothing
                                oListmember.bShowChosenCheckBox = False
                            End If

                            oListmember.Value = oListmember.TextFieldControl.Text
                            oListmember.Unit = oItemX.liParameterChildren(i).sUnit
                            oListmember.ID = oItemX.liParameterChildren(i).iVerifyID
                            oListmember.Max = oItemX.liParameterChildren(i).iMax
                            oListmember.Min = oItemX.liParameterChildren(i).iMin
                            oListmember.enGroupType = oItemX.enGroupType

                            oListmember.bMotherParameter = False

                            If oItemX.liParameterChildren(i).sDependentFunction IsNot Nothing Then
                                oListmember.sDependentFunction = oItemX.liParameterChildren(i).sDependentFunction
                                ' The dependent function gets a back-reference to this set,
                                ' presumably to read other parameters.
                                oListmember.oParameterObject = Me
                            End If

                            Add(oListmember)

                        Next
                        'Add a single value
                    Else
                        oListmember = New LOGICdriveParameter
                        oListmember.TextControl = New Label
                        oListmember.UnitControl = New Label
                        oListmember.BorderControl = New System.Windows.Forms.Label
                        oListmember.ChosenCheckBox = New System.Windows.Forms.CheckBox
                        oListmember.bShowChosenCheckBox = False
                        oListmember.Eligibility = oItemX.enEligibility
                        oListmember.DataSize = oItemX.enumDataSize
                        oListmember.ParameterTypEnum = oItemX.enumParameterType
                        oListmember.Verify = oItemX.enumVerify
                        oListmember.WriteProtectionEnum = oItemX.enumWriteProtection
                        oListmember.bShowComboBox = oItemX.bShowComboBox
                        oListmember.aShowComboBox = oItemX.aShowComboBox

                        If oItemX.bShowComboBox Then
                            oListmember.ComboBox = New ComboBox
                            ' reset max lengeth for every combobox
                            iMaxLengthDropDown = oListmember.ComboBox.Width - 20

                            oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                            oListmember.ComboBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes

                            ' add content to combobox
                            For Each oComboboxItem In oItemX.aShowComboBox
                                oListmember.ComboBox.Items.Add(oComboboxItem)
                                ' get the max lengeth to adjust the drop-down comboboxwidth corresposndentidly
                                If iMaxLengthDropDown < TextRenderer.MeasureText(oComboboxItem.sDisplayedText, oListmember.ComboBox.Font).Width Then
                                    iMaxLengthDropDown = TextRenderer.MeasureText(oComboboxItem.sDisplayedText, oListmember.ComboBox.Font).Width
                                End If
                            Next
                            ' adjust the drop-down combobox width
                            oListmember.ComboBox.DropDownWidth = iMaxLengthDropDown
                        End If

                        ' ... Textfield ...
                        oListmember.TextFieldControl = New EnhancedTextbox()
                        ' 1. Set target Datatype and other paraemeters first of all
                        ' of course I can only say that here. I know what I'm doing
                        oListmember.TextFieldControl._InputDataType = oItemX.eType

                        ' if there is a convert function defined I must take it into account
                        If oItemX.sConvertFunction IsNot Nothing Then
                            oListmember.TextFieldControl._NumericPrecision = 3

                            Dim x As Double = oItemX.iDefaultValue

                            oListmember.TextFieldControl._MaxValue = oItemX.sConvertFunction(oItemX.iMax, False)
                            oListmember.TextFieldControl._MinValue = oItemX.sConvertFunction(oItemX.iMin, False)

                            ' convert display value from int back to coded value and check for min./max. limitations and assure physical ranges only
                            x = oItemX.sConvertFunction(oItemX.iDefaultValue, False)
                            oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, x), oListmember.TextFieldControl._MaxValue).ToString

                            oListmember.BorderControl.Text = "( " + oListmember.TextFieldControl._MinValue.ToString + " - " + oListmember.TextFieldControl._MaxValue.ToString + " )"
                        Else
                            oListmember.TextFieldControl._MaxValue = oItemX.iMax
                            oListmember.TextFieldControl._MinValue = oItemX.iMin

                            ' convert display value from int back to coded value and check for min./max. limitations and assure physical ranges only
                            oListmember.TextFieldControl.Text = Math.Min(Math.Max(oListmember.TextFieldControl._MinValue, oItemX.iDefaultValue), oListmember.TextFieldControl._MaxValue)

                            oListmember.BorderControl.Text = "( " & oItemX.iMin & " - " & oItemX.iMax & " )"
                        End If

                        If eLanguage = clsCultureSettings.enLanguage.German Then
                            oListmember.TextControl.Text = oItemX.sTextGerman
                        ElseIf eLanguage = clsCultureSettings.enLanguage.English Then
                            oListmember.TextControl.Text = oItemX.sTextEnglish
                        End If

                        ' The unit is shown in brackets only when it is not empty. IIf evaluates
                        ' both branches.
                        oListmember.UnitControl.Text = IIf(oItemX.sUnit <> "", "[" + oItemX.sUnit + "]", "")
                        oListmember.sConvertFunction = oItemX.sConvertFunction

                        'Add raw values automatically
                        oListmember.Value = oListmember.TextFieldControl.Text
                        oListmember.Unit = oItemX.sUnit
                        oListmember.ID = oItemX.iVerifyID
                        oListmember.Max = oItemX.iMax
                        oListmember.Min = oItemX.iMin
                        oListmember.iHardwareID = oItemX.iHardwareID

                        oListmember.bShowGroupElement = False
                        ' -1 marks a standalone value, as opposed to a bit inside a group.
                        oListmember.iBitSignificance = -1
                        oListmember.bMotherParameter = False
                        Add(oListmember)
                    End If
                End If
            Next

            ' Try to transfer existing values. If there are no keep the default ones
            If Not bDiscardParmeter And aParameter.Count > 0 Then
                ' bAllowJump lets an old image that is shorter than the new list stop the parse
                ' early. The trailing new items keep their defaults.
                ParseDataOutOfAByteArray(aParameter, True)
            Else
                ' Update Parameter-references dictionary
                BuildParameterReferenceDictionary()
            End If

        End Sub

        ''' <summary>
        ''' Build lookup table for parameters for fast direct access to individual parameter
        ''' </summary>
        Private Sub BuildParameterReferenceDictionary()
            Try
                ' The dictionary is keyed by each item's ID, which is taken from iVerifyID.
                ' ToDictionary throws on a duplicate key, and in that case ParameterReference
                ' keeps its previous contents and only a log entry is written.
                ParameterReference = Me.ToDictionary(Function(value) value.ID, Function(value) value)
            Catch e As Exception
                clsHandledExceptionReport.logLog(Of clsLog)("Duplicate IDs defined for the list of parameter type: " + eKind.ToString)
            End Try
        End Sub

        Private Sub DrawHeadLine()

            elLabel = New EnhancedLabel
            ' Maybe will update the label before drawing, so we better assign the gradmode values in the very beginning.
            elLabel._GradientMode = EnhancedLabel.GradientModeEnum.HorizontalCenter
            elLabel._BorderStyle3D = Border3DStyle.Etched

            elLabel.Size = New Size(455, 30)
            elLabel.Location = New Point(137, 8)
            If eKind = EnumParameterKind.Adaptive Then
                elLabel.Text = "Adaptive"
            ElseIf eKind = EnumParameterKind.Factory Then
                elLabel.Text = "Factory"
            End If
            elLabel.TextAlign = ContentAlignment.MiddleCenter
            elLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
            Me.paParameterPanel.Controls.Add(elLabel)

            ' Add Visible start paramterization button
            Me.btoUpload = New System.Windows.Forms.Button()
            Me.btoUpload.Image = oUploadImage
            Me.btoUpload.Size = New System.Drawing.Size(36, 36)
            Me.btoUpload.BackColor = System.Drawing.Color.White
            Me.btoUpload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btoUpload.Location = New System.Drawing.Point(94, 10)
            Me.btoUpload.Text = ""
            Me.btoUpload.UseVisualStyleBackColor = False
            Me.paParameterPanel.Controls.Add(btoUpload)

            AddHandler btoUpload.Click, AddressOf Upload_Click

            ' Add Visible start paramterization button
            Me.btoDownload = New System.Windows.Forms.Button()
            Me.btoDownload.Image = oDownloadImage
            Me.btoDownload.Size = New System.Drawing.Size(36, 36)
            Me.btoDownload.BackColor = System.Drawing.Color.White
            Me.btoDownload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btoDownload.Location = New System.Drawing.Point(600, 10)
            Me.btoDownload.Text = ""
            Me.btoDownload.UseVisualStyleBackColor = False
            Me.paParameterPanel.Controls.Add(btoDownload)

            AddHandler btoDownload.Click, AddressOf Download_Click

            ' Upload and download are offered only in special mode while a device is connected.
            btoUpload.Visible = bSpezialModeParameterize And Not bOfflineMode
            btoDownload.Visible = bSpezialModeParameterize And Not bOfflineMode

            ' Define the outer panel-properties:
            Me.paParameterPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.paParameterPanel.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
            Me.paParameterPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.paParameterPanel.AutoScroll = True

            ' "Grab" focus when clicked to get the Grid rid from the Header-shifting
            RemoveHandler Me.paParameterPanel.Click, AddressOf Me.paParameterPanel_Click
            AddHandler Me.paParameterPanel.Click, AddressOf Me.paParameterPanel_Click

            ' Draw the Override Protection optionally
            If bWriteProdectionIgnor Then
                ' Created and wired only once. Later redraws reuse it, so its checked state
                ' survives Controls.Clear and the handler is not added twice.
                If Me.cbOverwriteProtection Is Nothing Then
                    Me.cbOverwriteProtection = New System.Windows.Forms.CheckBox()
                    AddHandler cbOverwriteProtection.CheckedChanged, AddressOf cbOverwriteprotection_CheckChanged
                End If
                Me.cbOverwriteProtection.Location = New System.Drawing.Point(5, 5)
                Me.cbOverwriteProtection.AutoSize = True
                Me.cbOverwriteProtection.Padding = New System.Windows.Forms.Padding(3, 2, 0, 0)
                Me.cbOverwriteProtection.Text = Me.sIgnoreWriteProtectionToolTipText
                ' Hidden exactly when the upload and download buttons are shown.
                Me.cbOverwriteProtection.Visible = Not (bSpezialModeParameterize And Not bOfflineMode)      ' Prevent flickering
                Me.paParameterPanel.Controls.Add(cbOverwriteProtection)
            End If

            ' ####################################
            ' 2. Header of the head panel only
            ' ####################################

            If eKind = EnumParameterKind.Adaptive Then
                elLabel = New EnhancedLabel
                ' Maybe will update the label before drawing, so we better assign the gradmode values in the very beginning.
                elLabel._GradientMode = EnhancedLabel.GradientModeEnum.HorizontalCenter
                elLabel._BorderStyle3D = Border3DStyle.Etched

                elLabel.Size = New Size(455, 30)
                elLabel.Location = New Point(137, 8)
                elLabel.TextAlign = ContentAlignment.MiddleCenter
                elLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
                elLabel.Text = "Adaptive Header"
                Me.paHeadPanel.Controls.Add(elLabel)

            ElseIf eKind = EnumParameterKind.Factory Then
                elLabel = New EnhancedLabel
                ' Maybe will update the label before drawing, so we better assign the gradmode values in the very beginning.
                elLabel._GradientMode = EnhancedLabel.GradientModeEnum.HorizontalCenter
                elLabel._BorderStyle3D = Border3DStyle.Etched

                elLabel.Size = New Size(455, 30)
                elLabel.Location = New Point(137, 150)
                elLabel.TextAlign = ContentAlignment.MiddleCenter
                elLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
                elLabel.Text = "Factory Header"
                Me.paHeadPanel.Controls.Add(elLabel)

                ' Define the outer panel-properties:
                Me.paHeadPanel.Dock = System.Windows.Forms.DockStyle.Fill
                Me.paHeadPanel.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
                Me.paHeadPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                Me.paHeadPanel.AutoScroll = True

                ' "Grab" focus when clicked to get the Grid rid from the Header-shifting
                RemoveHandler Me.paHeadPanel.Click, AddressOf Me.paHeadPanel_Click
                AddHandler Me.paHeadPanel.Click, AddressOf Me.paHeadPanel_Click

            End If
        End Sub

        ''' <summary>
        ''' Draws the header items into paHeadPanel first, then the remaining items into
        ''' paParameterPanel. The header loop runs at least once and continues while the summed
        ''' DataSize of the drawn items differs from iHeadSize, because a nonzero Integer converts
        ''' to True. Header item sizes must therefore add up to exactly iHeadSize. For example, with
        ''' iHeadSize 8 and header items of 2, 2, 2 and 2 bytes, it stops after four items.
        ''' </summary>
        Private Sub DrawParameter(Optional ByVal iOffset As Integer = 0)
            Dim iPosition As Integer
            Dim iElement As Integer = 0
            Dim iHeadNumber As Integer = 0
            Dim iHeadByteCount As Integer = 0
            Dim iLockIt As Boolean

            Dim oItem As LOGICdriveParameter

            oWriteProtectedToolTip.RemoveAll()

            Do
                oItem = Item(iHeadNumber)
                iLockIt = Not bSpezialModeParameterize

                ' Header rows start 50 pixels down plus the offset, 25 pixels apart. With the
                ' factory offset of 150, the first header row is at y=200, below the "Factory
                ' Header" label at y=150.
                iPosition = iHeadNumber * 25 + 50 + iOffset
                DrawParamaterLine(paHeadPanel, oItem, iPosition, iLockIt)

                iHeadNumber += 1
                iHeadByteCount += oItem.DataSize
            Loop While iHeadSize - iHeadByteCount

            ' Draw Parameter
            For i As Integer = iHeadNumber To Me.Count - 1

                oItem = Item(i)
                iLockIt = False

                ' Draw all parameters of a lower precedence as the "selected" one to be writeable.
                ' Draw always all parameters which are blocked and  force you to raise the config mode.

                If (iSafe >= oItem.Eligibility) Or (oItem.Verify = EnumVerify.OnlySingleMode And enParameterMode = EnumParameterMode.SingleSlave) _
                     Or bSpezialModeParameterize Then

                    ' At level 3, items whose eligibility is exactly 3 are shown but locked,
                    ' unless special mode is on or they are single-mode-only items in single-slave
                    ' mode.
                    If oItem.Eligibility = iSafe And iSafe = 3 And Not (oItem.Verify = EnumVerify.OnlySingleMode And enParameterMode = EnumParameterMode.SingleSlave) Then
                        If Not bSpezialModeParameterize Then
                            iLockIt = True
                        End If
                    End If

                    ' Group mothers have no TextControl and are skipped here. Their children are
                    ' drawn instead.
                    If Not oItem.TextControl Is Nothing Then
                        ' Parameter rows are numbered by iElement rather than by list index, so
                        ' items that are skipped leave no gaps. The factory offset is not applied
                        ' here.
                        iPosition = iElement * 25 + 50
                        ' Draw the item...
                        Call DrawParamaterLine(paParameterPanel, oItem, iPosition, iLockIt)

                        iElement += 1
                    End If
                End If
            Next

        End Sub

        Private Sub DrawParamaterLine(ByRef pPanel As Panel, ByVal item As LOGICdriveParameter, ByVal iPosition As Integer, ByVal iLockIt As Boolean)
            ' draw checkbox for override protection and prevent write protected parameter becomes uploaded
            Dim bOverwriteProtection As Boolean = False
            If Not Me.cbOverwriteProtection Is Nothing Then bOverwriteProtection = Me.cbOverwriteProtection.Checked

            item.TextControl.Location = New Point(30, iPosition)
            item.TextControl.AutoSize = True

            If item.bShowComboBox Then
                pPanel.Controls.Add(item.ComboBox)
                item.ComboBox.Location = New System.Drawing.Point(216, iPosition - 5)
                item.ComboBox.Size = New System.Drawing.Size(100, 20)
                pPanel.Controls.Add(item.TextFieldControl)
                item.TextFieldControl.Size = New Size(50, 20)
                item.TextFieldControl.Location = New Point(330, iPosition - 5)
            Else
                If item.bShowGroupElement Then
                    If item.enGroupType = enumGroupType.CheckBox Then
                        ' Changed to CheckBox
                        If item.ShowValueCheckBox.enEligibility = EnumUserRights.Read Or item.ShowValueCheckBox.enEligibility = EnumUserRights.ReadAndWrite _
                            Or bSpezialModeParameterize Then
                            pPanel.Controls.Add(item.ShowValueCheckBox.cbValueCheckBox)
                            item.ShowValueCheckBox.cbValueCheckBox.Size = New Size(14, 14)
                            item.ShowValueCheckBox.cbValueCheckBox.Location = New Point(230, iPosition)
                        End If
                    ElseIf item.enGroupType = enumGroupType.ComboBox Then
                        If item.ShowValueCheckBox.enEligibility = EnumUserRights.Read Or item.ShowValueCheckBox.enEligibility = EnumUserRights.ReadAndWrite _
                            Or bSpezialModeParameterize Then
                            pPanel.Controls.Add(item.ComboBox)
                            item.ComboBox.Location = New System.Drawing.Point(216, iPosition - 5)
                            item.ComboBox.Size = New System.Drawing.Size(100, 20)
                        End If
                    End If
                Else
                    pPanel.Controls.Add(item.TextFieldControl)
                    item.TextFieldControl.Location = New Point(230, iPosition - 6)
                    item.TextFieldControl.Size = New Size(86, 20)

                    ' Natural inputs always get three-decimal precision when drawn.
                    If item.TextFieldControl._InputDataType = enInputDataType.Natural Then item.TextFieldControl._NumericPrecision = 3

                    ' A text field is disabled when it is locked, or when it is write protected,
                    ' the override box is not checked and special mode is off. This state is fixed
                    ' at draw time, which is why toggling the override box redraws everything.
                    If iLockIt Or (item.WriteProtectionEnum = EnumWriteProtection.Yes And Not bOverwriteProtection And Not bSpezialModeParameterize) Then
                        item.TextFieldControl.Enabled = False
                    Else
                        item.TextFieldControl.Enabled = True
                    End If
                End If
            End If


            If Not item.bShowGroupElement Then
                pPanel.Controls.Add(item.BorderControl)
                item.BorderControl.Location = New System.Drawing.Point(500, iPosition)
                item.BorderControl.AutoSize = True

                pPanel.Controls.Add(item.UnitControl)
                item.UnitControl.AutoSize = True
                item.UnitControl.Location = New Point(455, iPosition)
            End If

            pPanel.Controls.Add(item.TextControl)

            ' Items whose WriteProtectionEnum equals 0 get a red "!" next to their label, with the
            ' write-protected tooltip. A new Label is created on every draw, sharing one ToolTip.
            If item.WriteProtectionEnum = 0 Then
                Dim oLabelWriteProtectedHint As New Label
                Dim oToolTip As ToolTip = oWriteProtectedToolTip
                pPanel.Controls.Add(oLabelWriteProtectedHint)
                oLabelWriteProtectedHint.Text = "!"
                oLabelWriteProtectedHint.ForeColor = Color.Red
                oLabelWriteProtectedHint.Font = New Font(oLabelWriteProtectedHint.Font.FontFamily, 10, FontStyle.Bold)
                oLabelWriteProtectedHint.Location = New Point(30 + item.TextControl.Size.Width, iPosition - 3)
                oLabelWriteProtectedHint.AutoSize = True

                oToolTip.SetToolTip(oLabelWriteProtectedHint, sWriteProtectedToolTipText)

            End If

            ' draw checkbox for override protection and prevent write protected parameter becomes uploaded
            If Not item.bShowGroupElement OrElse (Not item.ChosenCheckBox Is Nothing AndAlso item.bShowGroupElement AndAlso Not item.bMotherParameter) Then
                pPanel.Controls.Add(item.ChosenCheckBox)
                item.ChosenCheckBox.Location = New System.Drawing.Point(5, iPosition - 5)
                If Me.cbOverwriteProtection Is Nothing Then
                    bOverwriteProtection = False
                Else
                    bOverwriteProtection = Me.cbOverwriteProtection.Checked
                End If
                ' The selection checkbox is shown only for Parameter-type items that are not
                ' locked, are writable or overridden, and have bShowChosenCheckBox set. A hidden
                ' checkbox is also unchecked, so a parameter that cannot be selected never stays
                ' selected.
                If (item.ParameterTypEnum = EnumParameterType.Parameter) AndAlso Not iLockIt AndAlso ((item.WriteProtectionEnum = EnumWriteProtection.No) Or bOverwriteProtection) AndAlso item.bShowChosenCheckBox Then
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
        ''' Builds the byte image by appending the bytes of every item that is not a group child, in
        ''' list order. List order is therefore the byte layout. Group children are skipped because
        ''' their values live in the mother's text field. The result length is the sum of the item
        ''' sizes, because aArray is replaced at the end. Returns False if any field reported an
        ''' exceeded value, but the image is built either way.
        ''' </summary>
        Function ParseDataToAByteArray(ByRef aArray() As Byte) As Boolean
            Dim iCRC16 As Integer = -1
            Dim aCRC16() As Byte
            Dim listResultA As New List(Of Byte)
            Dim aTesting() As Byte
            ' to show max entered value exceeded
            Dim bMaxExcludedFree As Boolean = True

            'Allocate Memory for the Complete Array
            ReDim aArray(iDataSize - 1)

            ' Collect the Values into one Parameterarray
            For Each oX In Me

                ' generate CRC first and get aware of potentially exceeded values
                If Not oX.bShowGroupElement Then
                    ' Must run before _ValueExceeded is read, so that the flag reflects the
                    ' current text.
                    oX.TextFieldControl.checkValidity()
                    If oX.TextFieldControl._ValueExceeded Then
                        bMaxExcludedFree = False
                    End If

                    ' Factory structure special treatment: Calculate CRCs while parsing data
                    If eKind = EnumParameterKind.Factory Then
                        ' In a factory set, only items typed CRC_Header, CRC_Overall, Header or
                        ' Parameter contribute bytes. An item of any other type is left out of the
                        ' image.
                        If oX.ParameterTypEnum = EnumParameterType.CRC_Header Or oX.ParameterTypEnum = EnumParameterType.CRC_Overall Then

                            ' The CRC covers every byte collected so far. A CRC_Header item
                            ' therefore covers only the bytes before it, and a CRC_Overall item
                            ' also covers the header CRC already appended. Moving items in the
                            ' definition changes what each CRC covers.
                            iCRC16 = Generate_CRC(listResultA.ToArray)

                            ' BitConverter gives the four bytes of the Integer, least significant
                            ' first on little-endian machines, and only the first DataSize bytes
                            ' are kept. For example, a CRC of 0x1234 in a two-byte field is stored
                            ' as 34 12.
                            aCRC16 = BitConverter.GetBytes(iCRC16)
                            ' Only two bytes can be allowed
                            For i = 0 To oX.DataSize - 1
                                listResultA.Add(aCRC16(i))
                            Next

                            ' Update Form:
                            oX.TextFieldControl.Text = iCRC16.ToString

                        ElseIf oX.ParameterTypEnum = EnumParameterType.Header Or oX.ParameterTypEnum = EnumParameterType.Parameter Then

                            aTesting = ConvertAllToArray(oX)
                            For i = 0 To oX.DataSize - 1
                                listResultA.Add(aTesting(i))
                            Next

                        End If
                    Else    ' Adaptive
                        aTesting = ConvertAllToArray(oX)
                        For i = 0 To oX.DataSize - 1
                            listResultA.Add(aTesting(i))
                        Next
                    End If
                End If
            Next
            aArray = listResultA.ToArray
            Return bMaxExcludedFree
        End Function

        ''' <summary>
        ''' Reads the image field by field in list order, using each non-group item's DataSize as
        ''' its byte count. Without bAllowJump, a short array throws when indexing runs past its
        ''' end. With bAllowJump, it returns at the first field that does not fit, and that field
        ''' and all later items keep their current values.
        ''' </summary>
        Public Sub ParseDataOutOfAByteArray(ByVal aArray As Byte(), Optional ByVal bAllowJump As Boolean = False)
            Dim iCount As Integer = 0
            Dim aTemp() As Byte
            Dim bJump As Boolean = False

            ' Build lookup table for parameters for fast direct access to individual parameter
            BuildParameterReferenceDictionary()

            For Each oX In Me
                If Not oX.bShowGroupElement Then
                    ReDim aTemp(oX.DataSize - 1)
                    For i = 0 To oX.DataSize - 1
                        If bAllowJump AndAlso (iCount + i) > aArray.Count - 1 Then
                            bJump = True
                            Exit For
                        Else
                            aTemp(i) = aArray(iCount + i)
                        End If
                    Next
                    If (bJump) Then
                        Exit Sub
                    End If

                    ' Update Form:
                    oX.TextFieldControl.Text = ConvertAllToString(oX, aTemp)
                    oX.TextFieldControl.checkValidity()

                    ' Update selection if necesary
                    If oX.bShowComboBox Then oX.ChangeTextfield()

                    ' Update Counter
                    iCount = iCount + oX.DataSize

                Else
                    ' Group children come after their mother in the list, so the mother's text
                    ' field has already been updated when a child refreshes from it.
                    oX.ChangeTextfield()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Converts the item's Value, not the text box text, to raw bytes. A convert function is
        ''' applied first, in the display-to-raw direction.
        ''' </summary>
        Function ConvertAllToArray(ByVal oItem As LOGICdriveParameter) As Byte()
            Dim aArray() As Byte
            Dim sValue = oItem.Value
            Dim iValue As Double

            Select Case oItem.TextFieldControl._InputDataType
                Case enInputDataType.Integer, enInputDataType.enmStromInt
                    If oItem.sConvertFunction IsNot Nothing Then
                        iValue = oItem.sConvertFunction(CDbl(sValue), True)
                    Else
                        iValue = CDbl(sValue)
                    End If

                    Dim vValues As Integer

                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            ' Bit8 passes through CSByte and Bit16 through CShort into an Integer.
                            ' Both throw OverflowException outside their range and round halves
                            ' to even, so 2.5 becomes 2 and 3.5 becomes 4. Callers keep only the
                            ' first DataSize bytes, so -2 in a Bit16 field becomes FE FF.
                            vValues = CSByte(iValue)
                        Case EnumDataSize.Bit16
                            vValues = CShort(iValue)
                        Case EnumDataSize.Bit32
                            vValues = CInt(iValue)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    ' GetBytes on an Integer always returns four bytes, whatever DataSize says.
                    aArray = BitConverter.GetBytes(vValues)

                    Exit Select
                Case enInputDataType.Natural, enInputDataType.eRegularExpression, enInputDataType.enmArray, enInputDataType.Hexadecimal
                    If oItem.sConvertFunction IsNot Nothing Then
                        iValue = oItem.sConvertFunction(CDbl(sValue), True)
                    Else
                        iValue = CDbl(sValue)
                    End If

                    Dim vValues As UInt32
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            ' The unsigned path works the same way: CByte throws outside 0 to 255,
                            ' CUShort outside 0 to 65535, CUInt outside the UInt32 range, and only
                            ' the first DataSize bytes are used.
                            vValues = CByte(iValue)
                        Case EnumDataSize.Bit16
                            vValues = CUShort(iValue)
                        Case EnumDataSize.Bit32
                            vValues = CUInt(iValue)

                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    aArray = BitConverter.GetBytes(vValues)
                    Exit Select

                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select

            Return aArray
        End Function

        ''' <summary>
        ''' Turns the raw bytes of one field back into display text, applying the convert function
        ''' in the raw-to-display direction.
        ''' </summary>
        Function ConvertAllToString(ByVal oItem As LOGICdriveParameter, ByVal aArray As Byte()) As String
            Select Case oItem.TextFieldControl._InputDataType
                Case enInputDataType.Integer, enInputDataType.enmStromInt
                    Dim iValue As Integer

                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            iValue = If(aArray(0) > 127, CInt(aArray(0)) - 256, CInt(aArray(0)))
                        Case EnumDataSize.Bit16
                            iValue = CInt(BitConverter.ToInt16(aArray, 0))
                        Case EnumDataSize.Bit32
                            iValue = CInt(BitConverter.ToInt32(aArray, 0))
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    If oItem.sConvertFunction IsNot Nothing Then
                        Return oItem.sConvertFunction(CDbl(iValue), False)
                    Else
                        Return iValue
                    End If
                Case enInputDataType.Natural, enInputDataType.eRegularExpression, enInputDataType.enmArray, enInputDataType.Hexadecimal
                    Dim uiValue As UInt32

                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            uiValue = CUInt(aArray(0))
                        Case EnumDataSize.Bit16
                            uiValue = CUInt(BitConverter.ToUInt16(aArray, 0))
                        Case EnumDataSize.Bit32
                            uiValue = CUInt(BitConverter.ToUInt32(aArray, 0))
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    If oItem.sConvertFunction IsNot Nothing Then
                        Return oItem.sConvertFunction(CDbl(uiValue), False)
                    Else
                        Return uiValue
                    End If
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select
        End Function

        ''' <summary>
        ''' Narrows Value by the data size first and applies the convert function afterwards, in the
        ''' display-to-raw direction. The result of the convert function passes through CInt, which
        ''' throws outside the Int32 range.
        ''' </summary>
        Function ConvertParameterToValue(ByVal oItem As LOGICdriveParameter) As Long
            Dim sValue = oItem.Value
            Dim iValue As Long = 0

            Select Case oItem.TextFieldControl._InputDataType
                Case enInputDataType.Integer, enInputDataType.enmStromInt
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            iValue = CShort(sValue)
                        Case EnumDataSize.Bit16
                            iValue = CShort(sValue)
                        Case EnumDataSize.Bit32
                            iValue = CInt(sValue)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    If oItem.sConvertFunction IsNot Nothing Then
                        iValue = CInt(oItem.sConvertFunction(iValue, True))
                    End If

                    ConvertParameterToValue = iValue
                    Exit Select
                Case enInputDataType.Natural, enInputDataType.eRegularExpression, enInputDataType.enmArray, enInputDataType.Hexadecimal
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8
                            iValue = CUShort(sValue)
                        Case EnumDataSize.Bit16
                            iValue = CUShort(sValue)
                        Case EnumDataSize.Bit32
                            If CUInt(sValue) > UInt32.MaxValue Then
                                Throw New Exception("Unable to Convert Parameter!")
                            End If
                            iValue = CUInt(sValue)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    If oItem.sConvertFunction IsNot Nothing Then
                        iValue = CInt(oItem.sConvertFunction(iValue, True))
                    End If
                    ConvertParameterToValue = iValue
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select
        End Function

        ''' <summary>
        ''' Only writes the display text. Value, the byte image and the CRCs are not touched here.
        ''' </summary>
        Sub ConvertValueToParameter(ByVal oItem As LOGICdriveParameter, ByVal iValue As Long)
            Select Case oItem.TextFieldControl._InputDataType
                Case enInputDataType.Integer, enInputDataType.enmStromInt
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8, EnumDataSize.Bit16, EnumDataSize.Bit32
                            If oItem.sConvertFunction IsNot Nothing Then
                                oItem.TextFieldControl.Text = oItem.sConvertFunction(iValue, False)
                            Else
                                oItem.TextFieldControl.Text = iValue
                            End If
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    Exit Select
                Case enInputDataType.Natural, enInputDataType.eRegularExpression, enInputDataType.enmArray, enInputDataType.Hexadecimal
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit8, EnumDataSize.Bit16, EnumDataSize.Bit32
                            If oItem.sConvertFunction IsNot Nothing Then
                                oItem.TextFieldControl.Text = oItem.sConvertFunction(iValue, False)
                            Else
                                oItem.TextFieldControl.Text = iValue
                            End If
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    Exit Select
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select
        End Sub

        ''' <summary>
        ''' The CRC is taken over the whole array passed in. Callers store only its low two bytes.
        ''' </summary>
        Private Function Generate_CRC(ByVal aArray As Byte()) As Integer
            Return clsCRC.calculateCRC16CCITT1021(aArray, aArray.Count)
        End Function

#End Region

    End Class
End Namespace
