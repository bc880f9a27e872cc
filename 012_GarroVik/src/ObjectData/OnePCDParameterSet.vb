' Holds a power supply's parameter list for a chosen device version, builds WinForms controls for
' each entry, and converts values between those controls and big-endian byte buffers.
' GenerateParameter rebuilds the list from the MotherParameterSet definitions whose version is not
' newer than the selected one, carrying current values over by position unless told to discard
' them. DrawMe lays the entries onto a panel in a fixed order: editable parameter rows first, then
' the headings, then the read-only error and time blocks, then the operation time. iErrorOffset
' passes the running vertical position from each drawing step to the next. ParseDataToAByteArray
' and the two ParseDataOutOfAByteArray overloads move values out of and into the text fields
' through ConvertAllToArray and ConvertAllToString.
Imports GarroVik.UserControls
Imports GarroVik.UserControls.EnhancedTextbox
Imports GarroVik.Communication.Communication
Imports GarroVik.Operation_MessageBox
Imports GarroVik.SRG
Imports GarroVik.Tools

Namespace ObjectData
    ''' <summary>
    ''' Each item is one parameter with its own caption, unit, range label, text field, optional
    ''' combo box and selection check box; list order is both the drawing order and the order used
    ''' for positional value transfer.
    ''' </summary>
    Public Class OnePCDParameterSet : Inherits List(Of LOGICdriveParameter)

        Private paParameterPanel As Panel
        Private elLabel As UserControls.EnhancedLabel
        Private oListmember As LOGICdriveParameter
        Private vVersion As Version
        Private dParameterList As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet)
        ''' <summary>
        ''' Key into ParameterList; the constructor always leaves it as ONEPCD_1, while
        ''' changeVersion may set another device.
        ''' </summary>
        Private sSystemType As Global.GarroVik.Communication.Base.DataTypes.EDevice
        Private eLanguage As SRG.clsCultureSettings.enLanguage = SRG.clsCultureSettings.enLanguage.english
        ''' <summary>
        ''' Running vertical position in pixels shared by the drawing steps; it is -1 until
        ''' DrawParameter sets it, then DrawHeadLine, DrawErrorCodes and DrawOperationTime read it
        ''' in that order.
        ''' </summary>
        Private iErrorOffset As Integer = -1
        ''' <summary>
        ''' Access level compared against each entry's Eligibility; DrawParameter locks any row
        ''' whose Eligibility is greater than this value.
        ''' </summary>
        Private iSafe As Integer
        ''' <summary>
        ''' Backing field of iDataSize, set from generateParameterSize for the active version before
        ''' each list rebuild.
        ''' </summary>
        Private inDataSize As Integer
        Private inHeadSize As Integer
        Private bSingelSlaveParameterize As Boolean = False
        Private bOfflineMode As Boolean = False

        ''' <summary>
        ''' Rebuilt by ID before every ParseDataOutOfAByteArray call, and keeps its previous content
        ''' when duplicate IDs make the rebuild fail.
        ''' </summary>
        Private dictParameterReference As New Dictionary(Of Integer, LOGICdriveParameter) 'define the output for mapped 1:1 parameter (linq query)
        Private sWriteProtectedToolTipText As String = ""
        ''' <summary>
        ''' A single tooltip instance serves all red write-protection markers; DrawParameter clears
        ''' it before each redraw.
        ''' </summary>
        Private oWriteProtectedToolTip As New ToolTip


        ''' <summary>
        ''' Any system type other than ONEPCD_1 is replaced by ONEPCD_1, so ParameterList must hold
        ''' an ONEPCD_1 entry. The list starts empty here, so nothing is carried over and every
        ''' entry gets its clamped default.
        ''' </summary>
        Public Sub New(ByVal iSafe As Integer, ByVal eLanguage As SRG.clsCultureSettings.enLanguage, vVersion As Version, ParameterList As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet),
                       ByVal sSystemType As Global.GarroVik.Communication.Base.DataTypes.EDevice, sWriteProtectedToolTipText As String)

            Me.iSafe = iSafe
            Me.eLanguage = eLanguage
            Me.vVersion = vVersion
            Me.ParameterList = ParameterList
            Me.sSystemType = sSystemType
            Me.sWriteProtectedToolTipText = sWriteProtectedToolTipText

            If sSystemType = Global.GarroVik.Communication.Base.DataTypes.EDevice.ONEPCD_1 Then
                iDataSize = ParameterList(sSystemType).generateParameterSize(vVersion)
                Call GenerateParameter(False)
            Else
                iDataSize = ParameterList(Global.GarroVik.Communication.Base.DataTypes.EDevice.ONEPCD_1).generateParameterSize(vVersion)
                Me.sSystemType = Global.GarroVik.Communication.Base.DataTypes.EDevice.ONEPCD_1
                Call GenerateParameter(False)
            End If
        End Sub

        ''' <summary>
        ''' The call order is required: DrawParameter computes iErrorOffset, DrawHeadLine uses it
        ''' for the second heading, and DrawErrorCodes uses and advances it before DrawOperationTime
        ''' reads it. iOperationTime is shown as days and hh:mm:ss, counted in seconds.
        ''' </summary>
        Public Sub DrawMe(ByRef paParameterPanel As Panel, iOperationTime As UInteger)
            Me.paParameterPanel = paParameterPanel

            Call DrawParameter()
            Call DrawHeadLine()
            Call DrawErrorCodes()
            Call DrawOperationTime(paParameterPanel, iErrorOffset, iOperationTime)
        End Sub


        ''' <summary>
        ''' Unlike the constructor, this uses the given system type as is, so ParameterList must
        ''' contain it. With bDiscardParmeter False, current values are read out before the rebuild
        ''' and written back by list position; with True, every entry starts from its clamped
        ''' default.
        ''' </summary>
        Public Sub changeVersion(ByVal vVersion As Version, ParameterList As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet),
                                  sSystemType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional bDiscardParmeter As Boolean = False)
            Me.ParameterList = ParameterList
            Me.SystemType = sSystemType
            Me.sVersion = vVersion

            ' The size is recomputed from the new type's definitions for the new version before
            ' the list is rebuilt.
            iDataSize = ParameterList(sSystemType).generateParameterSize(vVersion)
            Call GenerateParameter(bDiscardParmeter)
        End Sub
        ''' <summary>
        ''' Only sets the flag on each entry; the check boxes appear or hide the next time
        ''' DrawParamaterLine draws that entry.
        ''' </summary>
        Public Sub setChosenAndShowCheckBoxenVisible(bVisible As Boolean, ByRef paParameterPanel As Panel)
            Me.paParameterPanel = paParameterPanel
            For Each EachParameter As LOGICdriveParameter In Me
                EachParameter.bShowChosenCheckBox = bVisible
            Next

        End Sub
        ''' <summary>
        ''' Every entry carrying the given ID receives the decoded value, so duplicates all change,
        ''' and an unknown ID changes nothing. iValue must have the byte layout that
        ''' ConvertAllToArray produces for that entry.
        ''' </summary>
        Public Sub setParameterOverID(iID As Integer, iValue As Byte())
            For Each EachParameter As LOGICdriveParameter In Me
                If EachParameter.ID = iID Then
                    EachParameter.TextFieldControl.Text = ConvertAllToString(EachParameter, iValue)
                End If
            Next
        End Sub

        ''' <summary>
        ''' aValue ends up holding the encoding of the last entry with that ID, and is left as
        ''' passed in when no entry matches. The bytes come from the entry's Value, not from its
        ''' text field.
        ''' </summary>
        Public Sub getParameterOverID(iID As Integer, ByRef aValue As Byte())
            For Each EachParameter As LOGICdriveParameter In Me
                If EachParameter.ID = iID Then
                    aValue = ConvertAllToArray(EachParameter)
                End If
            Next

        End Sub


#Region "Properties"
        Public Property ParameterList() As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet)
            Get
                Return dParameterList
            End Get
            Set(value As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet))
                dParameterList = value
            End Set
        End Property

        Public Property SystemType() As Global.GarroVik.Communication.Base.DataTypes.EDevice
            Get
                Return sSystemType
            End Get
            Set(value As Global.GarroVik.Communication.Base.DataTypes.EDevice)
                sSystemType = value
            End Set
        End Property

        Public Property ParameterReference() As Dictionary(Of Integer, LOGICdriveParameter)
            Get
                Return dictParameterReference
            End Get
            Set(value As Dictionary(Of Integer, LOGICdriveParameter))
                dictParameterReference = value
            End Set
        End Property

        Public Property sVersion() As Version
            Get
                Return vVersion
            End Get
            Set(value As Version)
                vVersion = value
            End Set
        End Property

        Public Property iDataSize() As Integer
            Get
                Return inDataSize
            End Get
            Set(value As Integer)
                inDataSize = value
            End Set
        End Property
#End Region

#Region "Visuals"

        ''' <summary>
        ''' Clicking empty panel space moves focus onto the panel and away from any text field.
        ''' </summary>
        Private Sub paParameterPanel_Click(sender As Object, e As EventArgs)
            paParameterPanel.Focus()
        End Sub

        ''' <summary>
        ''' Throws KeyNotFoundException if ParameterList has no definitions for the current
        ''' sSystemType.
        ''' </summary>
        Public Sub GenerateParameter(ByVal bDiscardParmeter As Boolean)
            Call CreatNewListMember(ParameterList(sSystemType).liParameterSet, bDiscardParmeter)
        End Sub


        ''' <summary>
        ''' Snapshots the current values, empties the list, creates fresh controls for each
        ''' definition available at the active version, then restores the snapshot.
        ''' </summary>
        Private Sub CreatNewListMember(ByVal liParameterSet As List(Of MotherParameterSet.sParameterSet), bDiscardParmeter As Boolean)
            Dim laCurrentParameterSetObject As New List(Of Byte()) ' need to differentiate byte per Parameter

            ' Must run before Clear, because the snapshot is read from the entries that Clear
            ' removes.
            If bDiscardParmeter = False Then
                ParseDataToAByteArray(laCurrentParameterSetObject)
            End If

            Clear()

            For Each ParameterInTerm As MotherParameterSet.sParameterSet In liParameterSet

                ' Definitions newer than the active version are skipped; for example, with version
                ' 2.0 selected, a definition tagged 2.1 is left out.
                If ParameterInTerm.vVersion <= Me.vVersion Then

                    oListmember = New LOGICdriveParameter()

                    oListmember.TextControl = New Label()
                    oListmember.UnitControl = New Label()
                    oListmember.BorderControl = New Label()
                    oListmember.ChosenCheckBox = New CheckBox()
                    oListmember.bShowChosenCheckBox = False
                    oListmember.Eligibility = ParameterInTerm.enEligibility
                    oListmember.DataSize = ParameterInTerm.enumDataSize
                    oListmember.ParameterTypEnum = ParameterInTerm.enumParameterType
                    oListmember.Verify = ParameterInTerm.enumVerify
                    oListmember.WriteProtectionEnum = ParameterInTerm.enumWriteProtection
                    oListmember.bShowComboBox = ParameterInTerm.bShowComboBox
                    oListmember.aShowComboBox = ParameterInTerm.aShowComboBox

                    ' The combo box is a fixed drop-down list filled with the definition's
                    ' elements, and is assigned only when the definition asks for one.
                    If ParameterInTerm.bShowComboBox = True Then
                        oListmember.ComboBox = New ComboBox()
                        oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        oListmember.ComboBox.RightToLeft = RightToLeft.Yes
                        For Each koParameterElement As LOGICdriveParameter.sComboBoxElement In ParameterInTerm.aShowComboBox
                            oListmember.ComboBox.Items.Add(koParameterElement)
                        Next

                    End If

                    oListmember.TextFieldControl = New UserControls.EnhancedTextbox

                    oListmember.TextFieldControl._InputDataType = ParameterInTerm.eType
                    oListmember.TextFieldControl._MaxValue = ParameterInTerm.iMax
                    oListmember.TextFieldControl._MinValue = ParameterInTerm.iMin
                    ' With min 10, max 100 and default 5, the field shows 10; a default of 250
                    ' would show 100.
                    oListmember.TextFieldControl.Text = Math.Min(Math.Max(ParameterInTerm.iMin, ParameterInTerm.iDefaultValue), ParameterInTerm.iMax) 'set Standard value in text field
                    ' Only German and English get a caption here; any other language leaves the
                    ' label text empty.
                    If eLanguage = clsCultureSettings.enLanguage.German Then
                        oListmember.TextControl.Text = ParameterInTerm.sTextGerman
                    ElseIf eLanguage = clsCultureSettings.enLanguage.english Then
                        oListmember.TextControl.Text = ParameterInTerm.sTextEnglish
                    End If
                    ' An empty unit gives an empty label rather than empty brackets; a unit of V
                    ' shows as [V].
                    oListmember.UnitControl.Text = IIf(ParameterInTerm.sUnit <> "", "[" & ParameterInTerm.sUnit & "]", "")
                    oListmember.BorderControl.Text = "( " & ParameterInTerm.iMin & " - " & ParameterInTerm.iMax & " )"

                    oListmember.sConvertFunction = ParameterInTerm.sConvertFunction


                    ' Value starts as the clamped default text; ConvertAllToArray encodes Value
                    ' rather than the text field.
                    oListmember.Value = oListmember.TextFieldControl.Text
                    oListmember.Unit = ParameterInTerm.sUnit

                    ' The verify ID is the key used by setParameterOverID, getParameterOverID and
                    ' the reference dictionary.
                    oListmember.ID = ParameterInTerm.iVerifyID

                    oListmember.Max = ParameterInTerm.iMax
                    oListmember.Min = ParameterInTerm.iMin

                    Add(oListmember) 'hier alles eintragen

                End If

            Next

            ' Restores by list position, not by ID: with 10 old entries and 12 new ones, entries 0
            ' to 9 get the old values and the two added entries keep their defaults. bAllowJump
            ' True stops the copy when the snapshot runs out.
            If bDiscardParmeter = False And laCurrentParameterSetObject.Count > 0 Then
                Call ParseDataOutOfAByteArray(laCurrentParameterSetObject, True)
            End If

        End Sub

        ''' <summary>
        ''' ToDictionary throws on duplicate IDs; the exception is logged and the previous
        ''' dictionary stays in place.
        ''' </summary>
        Private Sub BuildParameterReferenceDictionary()
            Try
                dictParameterReference = Me.ToDictionary(Function(value) value.ID, Function(value) value)
            Catch ex As Exception
                Call GarroVik.Tools.Logging.clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("Duplicate IDs defined for the list of parameter type: ")
            End Try
        End Sub

        ''' <summary>
        ''' Configures the panel and adds two headings: one fixed at y 8 above the parameter rows,
        ''' and one at iErrorOffset above the error blocks, so DrawParameter must already have run.
        ''' </summary>
        Private Sub DrawHeadLine()
            paParameterPanel.Dock = DockStyle.Fill
            paParameterPanel.BackColor = Color.FromArgb(255, 255, 192)
            paParameterPanel.BorderStyle = BorderStyle.Fixed3D
            paParameterPanel.AutoScroll = True
            ' Removing before adding keeps a single click subscription however often DrawMe is
            ' called.
            RemoveHandler paParameterPanel.Click, AddressOf paParameterPanel_Click
            AddHandler paParameterPanel.Click, AddressOf paParameterPanel_Click


            elLabel = New UserControls.EnhancedLabel()
            elLabel._GradientMode = UserControls.EnhancedLabel.GradientModeEnum.Vertical
            elLabel._BorderStyle3D = Border3DStyle.Etched
            elLabel.Size = New Size(455, 30)
            elLabel.Location = New Point(70, 8)
            ' Any language other than German falls back to the English heading, unlike the
            ' parameter captions, which stay empty.
            If eLanguage = clsCultureSettings.enLanguage.german Then
                elLabel.Text = "Netzteil"
            Else
                elLabel.Text = "Powersupply"
            End If
            elLabel.TextAlign = ContentAlignment.MiddleCenter
            elLabel.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
            paParameterPanel.Controls.Add(elLabel)

            elLabel = New UserControls.EnhancedLabel()
            elLabel._GradientMode = UserControls.EnhancedLabel.GradientModeEnum.Vertical
            elLabel._BorderStyle3D = Border3DStyle.Etched
            elLabel.Size = New Size(455, 30)
            elLabel.Location = New Point(70, iErrorOffset)
            If eLanguage = clsCultureSettings.enLanguage.german Then
                elLabel.Text = "Fehler Codes und Zeiten"
            Else
                elLabel.Text = "Error Codes and Times"
            End If
            elLabel.TextAlign = ContentAlignment.MiddleCenter
            elLabel.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
            paParameterPanel.Controls.Add(elLabel)
        End Sub

        ''' <summary>
        ''' Only Parameter-type entries get rows here, 25 pixels apart starting at y 50. With three
        ''' of them, rows sit at 50, 75 and 100, and iErrorOffset becomes 130; with none, iPosition
        ''' stays 0 and iErrorOffset is 30.
        ''' </summary>
        Private Sub DrawParameter()
            Dim iPosition As Integer
            Dim iCnt As Integer = 0
            iErrorOffset = -1
            Dim bLockIt As Boolean
            ' Drops tooltip links to markers from any earlier drawing before new ones are set.
            oWriteProtectedToolTip.RemoveAll()

            For Each EachParameter As LOGICdriveParameter In Me
                bLockIt = False

                ' An Eligibility above iSafe marks the row as locked for DrawParamaterLine.
                If EachParameter.Eligibility > iSafe Then
                    bLockIt = True
                End If

                If EachParameter.ParameterTypEnum = EnumParameterType.Parameter Then
                    iPosition = iCnt * 25 + 50 ' calculate position from Itemcount in List and Size
                    iCnt += 1
                    DrawParamaterLine(paParameterPanel, EachParameter, iPosition, bLockIt)
                End If
            Next

            iErrorOffset = iPosition + 30
        End Sub

        ''' <summary>
        ''' Places all non-Parameter entries below iErrorOffset. DrawErrorCodeLine advances iCnt by
        ''' reference by the number of lines each block uses, so each block starts below the
        ''' previous one. With iErrorOffset 130, an ERROR_2B1B1B block at iCnt 0 sits at 185, and
        ''' the next entry at 260.
        ''' </summary>
        Private Sub DrawErrorCodes()
            Dim iPosition As Integer
            Dim iCnt As Integer = 0

            For Each KoParameterInList As LOGICdriveParameter In Me

                If KoParameterInList.ParameterTypEnum <> EnumParameterType.Parameter Then
                    iPosition = iCnt * 25 + 50 + iErrorOffset + 5
                    DrawErrorCodeLine(paParameterPanel, KoParameterInList, iPosition, iCnt)
                End If

            Next

            ' DrawOperationTime adds 25 more pixels to this value. With no such entries, iPosition
            ' stays 0 and the result is 15.
            iErrorOffset = iPosition + 15
        End Sub


        ''' <summary>
        ''' Validates every field and encodes every entry, one array per entry in list order, even
        ''' after a field has failed. Returns False if any field exceeded its range. Encoding uses
        ''' each entry's Value, and a value that cannot be converted throws from ConvertAllToArray.
        ''' </summary>
        Public Function ParseDataToAByteArray(ByRef aArray As List(Of Byte())) As Boolean
            Dim bValidity As Boolean = True
            Dim eTmpValue As Byte()

            For Each eachItem As LOGICdriveParameter In Me
                eachItem.TextFieldControl.checkValidity
                If eachItem.TextFieldControl._ValueExceeded = True Then
                    bValidity = False
                End If
                eTmpValue = ConvertAllToArray(eachItem)
                aArray.Add(eTmpValue)
            Next

            ParseDataToAByteArray = bValidity
        End Function

        ''' <summary>
        ''' The i-th array must match the data type and size of the i-th entry, and extra arrays are
        ''' ignored. With bAllowJump False, aArray needs at least Count items; with True, entries
        ''' past the end of aArray keep their current text.
        ''' </summary>
        Public Sub ParseDataOutOfAByteArray(aArray As List(Of Byte()), Optional bAllowJump As Boolean = False)
            Call BuildParameterReferenceDictionary()

            For iCounter As Integer = 0 To Count - 1
                If bAllowJump And iCounter = aArray.Count Then
                    Exit Sub
                End If

                Me(iCounter).TextFieldControl.Text = ConvertAllToString(Me(iCounter), aArray(iCounter))
                Me(iCounter).TextFieldControl.checkValidity

            Next

        End Sub

        ''' <summary>
        ''' Slices one contiguous buffer, using each entry's DataSize as its byte count: with sizes
        ''' 2 and 4, the first entry reads bytes 0 to 1 and the second bytes 2 to 5. With bAllowJump
        ''' True, decoding stops at the first entry whose field would pass the buffer's end, leaving
        ''' it and all later entries unchanged; otherwise a short buffer throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Public Sub ParseDataOutOfAByteArray(aArray As Byte(), Optional bAllowJump As Boolean = False)
            Dim iCounter As Integer = 0
            Dim aByteField As Byte()
            Dim bLineJump As Boolean = False

            Call BuildParameterReferenceDictionary()

            For Each EachParameter As LOGICdriveParameter In Me
                aByteField = New Byte(EachParameter.DataSize - 1) {}
                'extracting the datatype out of the array alltogether
                For iSubCounter As Integer = 0 To EachParameter.DataSize - 1
                    If bAllowJump AndAlso iCounter + iSubCounter > aArray.Count - 1 Then
                        bLineJump = True
                        Exit For
                    End If

                    aByteField(iSubCounter) = aArray(iCounter + iSubCounter)
                Next

                If bLineJump Then
                    Exit Sub
                End If

                EachParameter.TextFieldControl.Text = ConvertAllToString(EachParameter, aByteField)
                EachParameter.TextFieldControl.checkValidity

                ' Moves to the first byte of the next field; fields are packed with no gap between
                ' them.
                iCounter += EachParameter.DataSize

            Next
        End Sub

        ''' <summary>
        ''' Lays one row out in fixed columns. The check box sits at x 5 and the caption at 30. The
        ''' value field sits at 230, or the combo box at 216 with a narrower field at 330. The unit
        ''' sits at 425 and the range at 470. Input controls sit 5 pixels above the row's y.
        ''' </summary>
        Private Sub DrawParamaterLine(ByRef pPanel As Panel, item As LOGICdriveParameter, iPosition As Integer, iLockIt As Boolean)

            item.TextControl.Location = New Point(30, iPosition) 'set label Textfield Location
            item.TextControl.AutoSize = True 'set label Textfield autosize
            '-------------------------------------------
            If item.bShowComboBox = True Then
                pPanel.Controls.Add(item.ComboBox) 'add combobox to pPanel
                item.ComboBox.Location = New Point(216, iPosition - 5) 'set combobox location
                item.ComboBox.Size = New Size(100, 20) 'set combobox size

                pPanel.Controls.Add(item.TextFieldControl) 'add textfield to pPanel
                item.TextFieldControl.Size = New Size(50, 20) 'set textfield size
                item.TextFieldControl.Location = New Point(330, iPosition - 5) 'set textfield Location
                '-------------------------------------------
            Else
                pPanel.Controls.Add(item.TextFieldControl) 'add textfield to pPanel
                item.TextFieldControl.Location = New Point(230, iPosition - 5) 'set textfield Location
                item.TextFieldControl.Size = New Size(86, 20) 'set textfield size
                If iLockIt Then
                    item.TextFieldControl.Enabled = False
                Else
                    item.TextFieldControl.Enabled = True
                End If
                '-------------------------------------------
            End If

            '-------------------------------------------
            pPanel.Controls.Add(item.BorderControl) 'add label Border to pPanel
            item.BorderControl.Location = New Point(470, iPosition) 'set label Border Location
            item.BorderControl.AutoSize = True 'set label Border autosize
            '-------------------------------------------
            pPanel.Controls.Add(item.UnitControl) 'add label unit to pPanel
            item.UnitControl.Location = New Point(425, iPosition) 'set label unit Location
            item.UnitControl.AutoSize = True 'set label unit autosize
            '-------------------------------------------
            pPanel.Controls.Add(item.TextControl) 'add label Textfield to pPanel

            ' A WriteProtectionEnum of 0 adds a red ! just right of the caption, whose tooltip
            ' shows sWriteProtectedToolTipText through the shared tooltip.
            If item.WriteProtectionEnum = 0 Then
                Dim elWriteProtected As New Label
                Dim toolWriteProtected As ToolTip = oWriteProtectedToolTip
                pPanel.Controls.Add(elWriteProtected)
                elWriteProtected.Text = "!"
                elWriteProtected.ForeColor = Color.Red
                elWriteProtected.Font = New Font(elWriteProtected.Font.FontFamily, 10, FontStyle.Bold)
                elWriteProtected.Location = New Point(30 + item.TextControl.Size.Width, iPosition - 3)
                toolWriteProtected.SetToolTip(elWriteProtected, sWriteProtectedToolTipText)
            End If

            ' The selection check box is added only for rows without a group element while
            ' selection is switched on. It is shown only for unlocked, non-protected Parameter
            ' rows; any other row's box is hidden and unchecked, so it cannot stay selected.
            If item.bShowGroupElement = False Then
                If item.bShowChosenCheckBox = True Then
                    pPanel.Controls.Add(item.ChosenCheckBox) 'add checkbox to pPanel
                    item.ChosenCheckBox.Location = New Point(5, iPosition - 5) 'set checkbox location
                    If item.ParameterTypEnum = EnumParameterType.Parameter And iLockIt = False And item.WriteProtectionEnum = EnumWriteProtection.No Then
                        item.ChosenCheckBox.Visible = True 'set checkbox visible
                    Else
                        item.ChosenCheckBox.Visible = False 'set checkbox invisible
                        item.ChosenCheckBox.Checked = False
                    End If
                End If
            End If

            pPanel.Update()

        End Sub
        ''' <summary>
        ''' Draws read-only text for one error or time entry and advances iCnt by the number of
        ''' 25-pixel lines the block uses: 2 for ERROR_Time, 1 for DRIVETIME and 3 for ERROR_2B1B1B.
        ''' </summary>
        Private Sub DrawErrorCodeLine(ByRef pPanel As Panel, item As LOGICdriveParameter, iPosition As Integer, ByRef iCnt As Integer)

            Dim lblControl As New Label
            Dim aByteField As Byte() = New Byte(4) {}
            ' The entry's Value re-encoded as big-endian bytes; only the ERROR_2B1B1B branch reads
            ' it.
            aByteField = ConvertAllToArray(item)


            If item.ParameterTypEnum = EnumParameterType.ERROR_Time Then

                ' The text field value is taken as seconds: 90061 shows as 1 days and 01:01:01.
                ' CInt throws if the text is not numeric.
                Dim iDays As Integer = CInt(item.TextFieldControl.Text)
                iCnt += 2

                Dim timestring As String = (iDays \ 86400) & " days and " &
                        Format((iDays Mod 86400) \ 3600, "00") & ":" &
                        Format(((iDays Mod 86400) Mod 3600) \ 60, "00") & ":" &
                        Format(((iDays Mod 86400) Mod 3600) Mod 60, "00")

                lblControl = New Label()
                ' Only IDs 13 and 15 get a caption; any other ID leaves the bold title empty.
                If item.ID = 13 Then
                    lblControl.Text = "Watchdog Error"
                ElseIf item.ID = 15 Then
                    lblControl.Text = "Real Time Clock Error"
                End If


                lblControl.TextAlign = ContentAlignment.TopLeft
                lblControl.Font = New Font("Microsoft Sans Serif", lblControl.Font.Size, FontStyle.Bold)
                lblControl.Location = New Point(80, iPosition)
                lblControl.AutoSize = True

                pPanel.Controls.Add(lblControl)
                lblControl = New Label()
                lblControl.Text = "Last Time"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(110, iPosition + 25)
                lblControl.Size = New Size(80, 20)
                pPanel.Controls.Add(lblControl)
                lblControl = New Label()
                lblControl.Text = timestring
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(200, iPosition + 25)
                lblControl.Size = New Size(300, 20)
                lblControl.AutoSize = True
                pPanel.Controls.Add(lblControl)

            ElseIf item.ParameterTypEnum = EnumParameterType.DRIVETIME Then
                ' Same seconds-to-days formatting as the ERROR_Time branch, drawn on a single
                ' line.
                Dim iDays As Integer = CInt(item.TextFieldControl.Text)
                iCnt += 1

                Dim timestring As String = (iDays \ 86400) & " days and " &
                        Format((iDays Mod 86400) \ 3600, "00") & ":" &
                        Format(((iDays Mod 86400) Mod 3600) \ 60, "00") & ":" &
                        Format(((iDays Mod 86400) Mod 3600) Mod 60, "00")

                lblControl = New Label()
                lblControl.Text = "Drive Time "
                lblControl.Font = New Font("Microsoft Sans Serif", lblControl.Font.Size, FontStyle.Bold)
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(80, iPosition + 10)
                lblControl.Size = New Size(80, 20)
                pPanel.Controls.Add(lblControl)
                lblControl = New Label()
                lblControl.Text = timestring
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(160, iPosition + 10)
                lblControl.Size = New Size(110, 20)

                pPanel.Controls.Add(lblControl)

            ElseIf item.ParameterTypEnum = EnumParameterType.ERROR_2B1B1B Then

                ' The first two bytes of the big-endian value are copied here and shown in hex as
                ' the error code.
                Dim aByByteField As Byte() = New Byte(1) {}

                Dim iTemp, iVoltage As Integer
                ' Positions 2 and 3 of the encoded value, after the two code bytes, supply the
                ' temperature and voltage shown below.
                iTemp = Tools.Utilities.clsConvert.convertByteArray2UInt(aByteField, 2, 1, False)
                iVoltage = Tools.Utilities.clsConvert.convertByteArray2UInt(aByteField, 3, 1, False)

                Array.Copy(aByteField, aByByteField, 2)

                iCnt += 3

                lblControl = New Label()
                lblControl.Text = "Error Code:"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(110, iPosition)
                lblControl.Size = New Size(80, 20)
                pPanel.Controls.Add(lblControl)


                lblControl = New Label()
                lblControl.Text = "0x" & Tools.Utilities.clsConvert.convertBytesToHexString(aByByteField)
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(200, iPosition)
                lblControl.Size = New Size(48, 20)
                pPanel.Controls.Add(lblControl)


                lblControl = New Label()
                lblControl.Text = "Temp:"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(110, iPosition + 25)
                lblControl.Size = New Size(80, 20)
                pPanel.Controls.Add(lblControl)
                lblControl = New Label()
                lblControl.Text = iTemp.ToString("0") & " [°C]"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(200, iPosition + 25)
                lblControl.Size = New Size(51, 20)
                pPanel.Controls.Add(lblControl)

                lblControl = New Label()
                lblControl.Text = "Voltage:"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(110, iPosition + 50)
                lblControl.Size = New Size(80, 20)
                pPanel.Controls.Add(lblControl)
                lblControl = New Label()
                lblControl.Text = iVoltage.ToString("0") & "  [V]"
                lblControl.TextAlign = ContentAlignment.TopRight
                lblControl.Location = New Point(200, iPosition + 50)
                lblControl.Size = New Size(51, 30)
                pPanel.Controls.Add(lblControl)

            Else
                ' Any other type draws nothing and leaves iCnt unchanged.
                Exit Sub
            End If

            pPanel.Update()

        End Sub
        ''' <summary>
        ''' Formats the seconds the same way as the drive time. The 20-pixel bottom padding makes
        ''' the last label taller, which adds space at the end of the scrolled area.
        ''' </summary>
        Private Sub DrawOperationTime(ByRef pPanel As Panel, iPosition As Integer, iOperationTime As UInteger)
            Dim lblControl As New Label()

            Dim sTimeString As String = (iOperationTime \ 86400) & " days and " &
                    Format((iOperationTime Mod 86400) \ 3600, "00") & ":" &
                    Format(((iOperationTime Mod 86400) Mod 3600) \ 60, "00") & ":" &
                    Format(((iOperationTime Mod 86400) Mod 3600) Mod 60, "00")

            lblControl.Text = "Operation Time "
            lblControl.Font = New Font("Microsoft Sans Serif", lblControl.Font.Size, FontStyle.Bold)
            lblControl.TextAlign = ContentAlignment.TopRight
            lblControl.Location = New Point(65, iPosition + 25)
            lblControl.Size = New Size(80, 20)
            lblControl.AutoSize = True
            pPanel.Controls.Add(lblControl)
            lblControl = New Label()
            lblControl.Text = sTimeString
            lblControl.TextAlign = ContentAlignment.TopRight
            lblControl.Location = New Point(165, iPosition + 25)
            lblControl.AutoSize = True
            lblControl.Size = New Size(110, 20)
            lblControl.Padding = New Padding(0, 0, 0, 20)
            pPanel.Controls.Add(lblControl)
        End Sub

#End Region

        ''' <summary>
        ''' Parses the entry's Value as a Double and passes it through sConvertFunction with True
        ''' when one is set. It then narrows the result to the signed or unsigned type of the
        ''' entry's size and returns the bytes big-endian; for example, 300 as an unsigned 16-bit
        ''' value gives 0x01 0x2C. The narrowing conversions round and throw OverflowException
        ''' outside the type's range, and any other type or size throws.
        ''' </summary>
        Public Function ConvertAllToArray(oItem As LOGICdriveParameter) As Byte()
            Dim SByteArray, aByteArray As Byte()
            Dim sParsestring As String
            Dim dValue As Double

            sParsestring = oItem.Value
            If Not oItem.sConvertFunction Is Nothing Then
                dValue = oItem.sConvertFunction.Invoke(CDbl(sParsestring), True)
            Else
                dValue = CDbl(sParsestring)
            End If

            Select Case oItem.TextFieldControl._InputDataType
                Case EnhancedTextbox.enInputDataType.INTEGER
                    'Signed
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            aByteArray = BitConverter.GetBytes(CShort(dValue))
                            ' BitConverter follows host byte order, so reversing on little-endian
                            ' hosts makes the result big-endian on every host.
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aByteArray)
                            End If
                            SByteArray = aByteArray
                        Case EnumDataSize.Bit32
                            aByteArray = BitConverter.GetBytes(CInt(dValue))
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aByteArray)
                            End If
                            SByteArray = aByteArray
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                Case EnhancedTextbox.enInputDataType.USHORT, EnhancedTextbox.enInputDataType.UINTEGER, EnhancedTextbox.enInputDataType.DezimalZahl, EnhancedTextbox.enInputDataType.Hexadecimal
                    'Unsigned
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            aByteArray = BitConverter.GetBytes(CUShort(dValue))
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aByteArray)
                            End If
                            SByteArray = aByteArray
                        Case EnumDataSize.Bit32
                            aByteArray = BitConverter.GetBytes(CUInt(dValue))
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aByteArray)
                            End If
                            SByteArray = aByteArray
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select

            Return SByteArray
        End Function

        ''' <summary>
        ''' Inverse of ConvertAllToArray: reads a big-endian value of the entry's type and size,
        ''' passes it through sConvertFunction with False when one is set, and returns the text. For
        ''' example, FF FE as a signed 16-bit value gives -2.
        ''' </summary>
        Private Function ConvertAllToString(ByVal oItem As LOGICdriveParameter, ByVal aArray As Byte()) As String
            ' Works on a copy, so the reversal below leaves the caller's array unchanged.
            Dim aSupplyField() As Byte = aArray.Clone()
            Dim sValue As String

            Select Case oItem.TextFieldControl._InputDataType
                Case EnhancedTextbox.enInputDataType.INTEGER
                    Dim iValue As Integer
                    'Signed
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aSupplyField)
                            End If
                            ' The 16-bit result is sign-extended into the Integer.
                            iValue = BitConverter.ToInt16(aSupplyField, 0)
                        Case EnumDataSize.Bit32
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aSupplyField)
                            End If
                            iValue = BitConverter.ToInt32(aSupplyField, 0)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    If Not oItem.sConvertFunction Is Nothing Then
                        sValue = CStr(oItem.sConvertFunction.Invoke(iValue, False))
                    Else
                        sValue = CStr(iValue)
                    End If

                Case EnhancedTextbox.enInputDataType.USHORT, EnhancedTextbox.enInputDataType.UINTEGER, EnhancedTextbox.enInputDataType.DezimalZahl, EnhancedTextbox.enInputDataType.Hexadecimal
                    Dim uValue As UInteger
                    'Unsigned
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aSupplyField)
                            End If
                            uValue = BitConverter.ToUInt16(aSupplyField, 0)
                        Case EnumDataSize.Bit32
                            If BitConverter.IsLittleEndian Then
                                Array.Reverse(aSupplyField)
                            End If
                            uValue = BitConverter.ToUInt32(aSupplyField, 0)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                    If Not oItem.sConvertFunction Is Nothing Then
                        sValue = CStr(oItem.sConvertFunction.Invoke(uValue, False))
                    Else
                        sValue = CStr(uValue)
                    End If
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select

            Return sValue
        End Function

    End Class
End Namespace
