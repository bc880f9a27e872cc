' Turns a versioned table of drive parameter definitions into a list of editable parameter rows
' and draws them, with error records and times, onto a WinForms panel. The constructor and
' changeVersion pick a device entry from the parameter dictionary and rebuild the list through
' GenerateParameter. When rebuilding, they snapshot the current values as byte arrays and write
' them back by position. Values move between text fields and big-endian byte arrays through
' ConvertAllToArray and ConvertAllToString. DrawMe must run the draw steps in a fixed order,
' because each step passes its vertical end position to the next through iErrorOffset.
Imports Garrovik.UserControls
Imports Garrovik.SRG
Imports Garrovik.Communication.Communication
Imports Garrovik.Tools.Logging
Imports Garrovik.Tools.Utilities


Namespace ObjectData
    ''' <summary>
    ''' Is itself the list of parameter rows, so list order is the order used for drawing, for
    ''' positional restore and for walking a flat byte buffer.
    ''' </summary>
    Public Class OnePCDParameterSet
        Inherits List(Of LOGICdriveParameter) '------------------------- liste von parametern
        Private paParameterPanel As Panel
        Private elLabel As EnhancedLabel
        ''' <summary>
        ''' Working variable reused for each row built in CreatNewListMember; it holds only the last
        ''' row added.
        ''' </summary>
        Private oListmember As LOGICdriveParameter
        Private vVersion As Version
        Private dParameterList As Dictionary(Of EnumDevice, MotherParameterSet)
        Private sSystemType As EnumDevice
        ''' <summary>
        ''' Chooses German or English captions; any other language leaves parameter captions empty
        ''' and uses the English headline texts.
        ''' </summary>
        Dim eLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.English
        ''' <summary>
        ''' Vertical layout cursor shared by the draw steps; it is -1 until DrawParameter has run,
        ''' then holds the y of the error headline, and later the y for the operation time.
        ''' </summary>
        Dim iErrorOffset As Integer = -1
        ''' <summary>
        ''' Access level compared against each row's Eligibility; rows above it are drawn with a
        ''' disabled text field.
        ''' </summary>
        Private iSafe As Integer
        ''' <summary>
        ''' One tooltip instance for all write-protection markers; DrawParameter clears it before
        ''' each redraw so stale labels do not keep tips.
        ''' </summary>
        Private oWriteProtectedToolTip As New ToolTip

        '---------------------------------------------------------construct
        Private inDataSize As Integer
        Private inHeadSize As Integer
        Private bSingelSlaveParameterize As Boolean = False
        Private bOfflineMode As Boolean = False
        ''' <summary>
        ''' ID to row lookup, rebuilt before each byte-buffer parse; it keeps its previous content
        ''' when the IDs are not unique.
        ''' </summary>
        Private dictParameterReference As New Dictionary(Of Integer, LOGICdriveParameter)
        Private sWriteProtectedToolTipText As String = ""

        ''' <summary>
        ''' Both branches end with the SINGLE_SLAVE_OBJ entry as the system type, so any other
        ''' requested type is replaced by it here. The list starts empty, so
        ''' GenerateParameter(False) finds nothing to restore and every row keeps its clamped
        ''' default.
        ''' </summary>
        Public Sub New(iSafe As Integer, eLanguage As clsCultureSettings.enLanguage, vVersion As Version, ParameterList As Dictionary(Of EnumDevice, MotherParameterSet), sSystemType As EnumDevice, sWriteProtectedToolTipText As String)
            Me.iSafe = iSafe
            Me.eLanguage = eLanguage
            Me.vVersion = vVersion
            Me.ParameterList = ParameterList
            Me.sSystemType = sSystemType
            Me.sWriteProtectedToolTipText = sWriteProtectedToolTipText


            If sSystemType = EnumDevice.SINGLE_SLAVE_OBJ Then
                Me.iDataSize = ParameterList(sSystemType).generateParameterSize(Me.vVersion)
                Me.GenerateParameter(False)
            Else
                ' A missing SINGLE_SLAVE_OBJ key makes the dictionary indexer throw
                ' KeyNotFoundException.
                Me.iDataSize = ParameterList(EnumDevice.SINGLE_SLAVE_OBJ).generateParameterSize(Me.vVersion)
                Me.sSystemType = EnumDevice.SINGLE_SLAVE_OBJ
                Me.GenerateParameter(False)
            End If
        End Sub

        ''' <summary>
        ''' Draws into the given panel without removing controls that are already on it; callers
        ''' that redraw need to clear the panel first.
        ''' </summary>
        Public Sub DrawMe(ByRef paParameterPanel As Panel, iOperationTime As UInteger)
            Me.paParameterPanel = paParameterPanel

            ' Order is required: DrawParameter sets iErrorOffset, DrawHeadLine places the error
            ' headline at it, DrawErrorCodes starts below it and moves it on, and
            ' DrawOperationTime draws at the final value. Called in another order, the error
            ' headline lands at -1 or at a stale position.
            Me.DrawParameter()
            Me.DrawHeadLine()
            Me.DrawErrorCodes()
            Me.DrawOperationTime(paParameterPanel, Me.iErrorOffset, iOperationTime)
        End Sub

        ''' <summary>
        ''' Unlike the constructor, uses sSystemType exactly as given, so that key must exist in
        ''' ParameterList. With bDiscardParmeter False, the old values are put back by list index,
        ''' not by ID. If the new version adds or drops a row in the middle, later values shift onto
        ''' other rows.
        ''' </summary>
        Public Sub changeVersion(vVersion As Version, ParameterList As Dictionary(Of EnumDevice, MotherParameterSet), ByVal sSystemType As EnumDevice, Optional bDiscardParmeter As Boolean = False)
            Me.ParameterList = ParameterList
            Me.SystemType = sSystemType

            Me.sVersion = vVersion
            Me.iDataSize = ParameterList(sSystemType).generateParameterSize(Me.sVersion)
            Me.GenerateParameter(bDiscardParmeter)
        End Sub

        ''' <summary>
        ''' Only sets the flag and keeps the panel reference; the checkboxes appear on the next
        ''' DrawMe. Rebuilding the list resets every flag to False.
        ''' </summary>
        Public Sub setChosenAndShowCheckBoxenVisible(bVisible As Boolean, ByRef paParameterPanel As Panel)
            Me.paParameterPanel = paParameterPanel

            For Each oElement As LOGICdriveParameter In Me
                oElement.bShowChosenCheckBox = bVisible
            Next
        End Sub

        ''' <summary>
        ''' Writes to every row with that ID, so duplicate IDs all receive the value; an unknown ID
        ''' changes nothing.
        ''' </summary>
        Public Sub setParameterOverID(ByVal iID As Integer, ByVal iValue() As Byte)
            For Each item As LOGICdriveParameter In Me
                If item.ID = iID Then
                    item.TextFieldControl.Text = ConvertAllToString(item, iValue)
                End If
            Next
        End Sub

        ''' <summary>
        ''' With duplicate IDs the last match wins; with no match aValue stays as the caller passed
        ''' it.
        ''' </summary>
        Public Sub getParameterOverID(ByVal iID As Integer, ByRef aValue() As Byte)
            For Each item As LOGICdriveParameter In Me
                If item.ID = iID Then
                    aValue = ConvertAllToArray(item)
                End If
            Next
        End Sub

        Public Property ParameterList As Dictionary(Of EnumDevice, MotherParameterSet)
            Set(value As Dictionary(Of EnumDevice, MotherParameterSet))
                dParameterList = value
            End Set
            Get
                Return dParameterList
            End Get
        End Property

        Public Property SystemType As EnumDevice
            Set(value As EnumDevice)
                sSystemType = value
            End Set
            Get
                Return sSystemType
            End Get
        End Property

        Public Property ParameterReference As Dictionary(Of Integer, LOGICdriveParameter)
            Set(value As Dictionary(Of Integer, LOGICdriveParameter))
                dictParameterReference = value
            End Set
            Get
                Return dictParameterReference
            End Get
        End Property


        ''' <summary>
        ''' Setting this alone neither recomputes iDataSize nor rebuilds the rows; changeVersion
        ''' does both.
        ''' </summary>
        Public Property sVersion() As Version

            Set(ByVal value As Version)
                vVersion = value
            End Set
            Get
                Return vVersion
            End Get
        End Property

        ''' <summary>
        ''' Only stores the size computed from the definitions; nothing in this class reads it back.
        ''' </summary>
        Public Property iDataSize As Integer
            Set(ByVal value As Integer)
                inDataSize = value
            End Set
            Get
                Return inDataSize
            End Get
        End Property


        ''' <summary>
        ''' Clicking empty panel space moves focus to the panel, so an edited text field loses
        ''' focus.
        ''' </summary>
        Private Sub paParameterPanel_Click(sender As Object, e As EventArgs)
            paParameterPanel.Focus()
        End Sub

        '------------------------------------------------create Parameterset from cfg
        Public Sub GenerateParameter(bDiscardParmeter As Boolean)
            ' Uses whatever sSystemType holds at call time, so SystemType must be set first, as
            ' changeVersion does.
            CreatNewListMember(ParameterList(sSystemType).liParameterSet, bDiscardParmeter)
        End Sub

        '-------------------------------------------------fill  Array
        Private Sub CreatNewListMember(ByVal liParameterSet As List(Of MotherParameterSet.sParameterSet), bDiscardParmeter As Boolean)
            ' Receives one byte array per existing row, in list order, so values survive the
            ' rebuild.
            Dim aDataArray As New List(Of Byte())

            ' Must run before Clear, because the values are read from the rows that Clear removes.
            If Not bDiscardParmeter Then ParseDataToAByteArray(aDataArray)

            Me.Clear()

            '***************************************************************************************************doing with parameter
            For Each item In liParameterSet
                ' Skips definitions newer than the current version, so an older version gives a
                ' shorter list and the positional restore sees fewer rows.
                If item.vVersion > vVersion Then Continue For
                oListmember = New LOGICdriveParameter
                oListmember.TextControl = New Label
                oListmember.UnitControl = New Label
                oListmember.BorderControl = New Label
                oListmember.ChosenCheckBox = New CheckBox
                ' Checkbox stays hidden until setChosenAndShowCheckBoxenVisible turns it on.
                oListmember.bShowChosenCheckBox = False
                oListmember.Eligibility = item.enEligibility

                oListmember.DataSize = item.enumDataSize
                oListmember.ParameterTypEnum = item.enumParameterType
                oListmember.Verify = item.enumVerify
                oListmember.WriteProtectionEnum = item.enumWriteProtection
                oListmember.bShowComboBox = item.bShowComboBox
                oListmember.aShowComboBox = item.aShowComboBox
                ' Combo boxes get their items only here; the drawing code places them beside a
                ' narrower text field.
                If item.bShowComboBox Then
                    oListmember.ComboBox = New ComboBox
                    oListmember.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                    oListmember.ComboBox.RightToLeft = RightToLeft.Yes
                    For Each element In item.aShowComboBox
                        oListmember.ComboBox.Items.Add(element)
                    Next
                End If
                oListmember.TextFieldControl = New EnhancedTextbox
                oListmember.TextFieldControl._InputDataType = item.eType
                oListmember.TextFieldControl._MaxValue = item.iMax
                oListmember.TextFieldControl._MinValue = item.iMin
                ' Clamps the default into the allowed range: with iMin 0 and iMax 100, a default
                ' of 150 shows 100 and a default of -5 shows 0.
                oListmember.TextFieldControl.Text = Math.Min(Math.Max(item.iMin, item.iDefaultValue), item.iMax)

                If Me.eLanguage = clsCultureSettings.enLanguage.German Then
                    oListmember.TextControl.Text = item.sTextGerman
                ElseIf Me.eLanguage = clsCultureSettings.enLanguage.English Then
                    oListmember.TextControl.Text = item.sTextEnglish
                End If

                ' A unit such as V is shown as "[V]"; an empty unit shows nothing.
                oListmember.UnitControl.Text = IIf(item.sUnit <> "", "[" & item.sUnit & "]", "")
                oListmember.BorderControl.Text = "( " & item.iMin & " - " & item.iMax & " )"
                oListmember.sConvertFunction = item.sConvertFunction

                ' Value takes the initial text; ConvertAllToArray reads Value, not the text field.
                oListmember.Value = oListmember.TextFieldControl.Text
                oListmember.Unit = item.sUnit
                ' The verify ID becomes the row ID used by the ID lookups and by the reference
                ' dictionary.
                oListmember.ID = item.iVerifyID
                oListmember.Max = item.iMax
                oListmember.Min = item.iMin

                Me.Add(oListmember)
            Next
            ' Restores by index with bAllowJump True, so a new list longer than the snapshot keeps
            ' defaults on its extra rows; extra snapshot entries are ignored.
            If Not bDiscardParmeter And (aDataArray.Count > 0) Then ParseDataOutOfAByteArray(aDataArray, True)
        End Sub

        Private Sub BuildParameterReferenceDictionary()
            Try
                ' ToDictionary throws on the first duplicate ID, which the catch turns into a log
                ' entry.
                dictParameterReference = Me.ToDictionary(Function(value) value.ID, Function(value) value)
            Catch ex As Exception
                ' The log names the XML file of this system type, found by deserializing the
                ' parameter dictionary for the current version.
                clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("Duplicate IDs defined for the list of parameter type: " & clsParameterSerializer.DeserializeXmlToParameterDictionary(vVersion)(Me.SystemType).xmlFilename)
            End Try
        End Sub

        ''' <summary>
        ''' Styles the panel and adds two captions: a fixed one at the top and the error headline at
        ''' iErrorOffset, which DrawParameter must already have set.
        ''' </summary>
        Private Sub DrawHeadLine()
            paParameterPanel.Dock = DockStyle.Fill
            paParameterPanel.BackColor = Drawing.Color.FromArgb(255, 255, 192)
            paParameterPanel.BorderStyle = BorderStyle.Fixed3D
            paParameterPanel.AutoScroll = True
            ' Removing before adding keeps repeated DrawMe calls from attaching the click handler
            ' more than once; removing a handler that is not attached does nothing.
            RemoveHandler paParameterPanel.Click, AddressOf paParameterPanel_Click
            AddHandler paParameterPanel.Click, AddressOf paParameterPanel_Click

            '******************************************************************** Drive Caption
            elLabel = New EnhancedLabel
            elLabel._GradientMode = EnhancedLabel.GradientModeEnum.Vertical_Positiv
            elLabel._BorderStyle3D = Border3DStyle.Etched
            elLabel.Size = New Size(455, 30)
            elLabel.Location = New Point(70, 8)
            If eLanguage = clsCultureSettings.enLanguage.German Then
                elLabel.Text = "Netzteil"
            Else
                elLabel.Text = "Powersupply"
            End If

            elLabel.TextAlign = ContentAlignment.MiddleCenter
            elLabel.Font = New Drawing.Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
            paParameterPanel.Controls.Add(elLabel)
            elLabel = New EnhancedLabel
            elLabel._GradientMode = EnhancedLabel.GradientModeEnum.Vertical_Positiv
            elLabel._BorderStyle3D = Border3DStyle.Etched
            elLabel.Size = New Size(455, 30)
            elLabel.Location = New Point(70, iErrorOffset)
            If eLanguage = clsCultureSettings.enLanguage.German Then
                elLabel.Text = "Fehler Codes und Zeiten"
            Else
                elLabel.Text = "Error Codes and Times"
            End If
            elLabel.TextAlign = ContentAlignment.MiddleCenter
            elLabel.Font = New Drawing.Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
            paParameterPanel.Controls.Add(elLabel)
        End Sub

        ''' <summary>
        ''' Lays out only rows of type Parameter, 25 pixels apart starting at y 50. Rows with
        ''' Eligibility above iSafe are drawn, but their text field is disabled.
        ''' </summary>
        Private Sub DrawParameter()
            Dim iPosition As Integer
            Dim iCnt As Integer = 0
            Dim bVisible As Boolean
            ' Resets the cursor so a redraw does not build on the previous layout.
            iErrorOffset = -1
            oWriteProtectedToolTip.RemoveAll()
            For Each item In Me
                bVisible = False
                If item.Eligibility <= iSafe Then
                    bVisible = True
                End If
                If item.ParameterTypEnum = EnumParameterType.Parameter Then
                    ' Rows are placed by count, not list index: three parameters go to y 50, 75
                    ' and 100, with other row types between them taking no space.
                    iPosition = iCnt * 25 + 50
                    iCnt += 1
                    DrawParamaterLine(paParameterPanel, item, iPosition, Not bVisible)
                End If
            Next
            ' The error headline goes 30 below the last parameter row: after y 100 it lands at
            ' 130. With no parameter rows iPosition stays 0, giving 30.
            iErrorOffset = iPosition + 30
        End Sub

        ''' <summary>
        ''' Draws all non-Parameter rows below the error headline. DrawErrorCodeLine advances iCnt
        ''' by the number of 25-pixel lines each record uses.
        ''' </summary>
        Private Sub DrawErrorCodes()
            Dim iPosition As Integer
            Dim iCnt As Integer = 0
            For Each item In Me
                If Not item.ParameterTypEnum = EnumParameterType.Parameter Then
                    ' With iErrorOffset 130, the first record starts at 0*25+50+130+5 = 185; after
                    ' an ERROR_Time record (iCnt 2) the next starts at 235.
                    iPosition = iCnt * 25 + 50 + Me.iErrorOffset + 5

                    ' Row types without a drawing case leave iCnt unchanged and draw nothing, so
                    ' the next record reuses the same position.
                    DrawErrorCodeLine(paParameterPanel, item, iPosition, iCnt)
                End If
            Next
            ' Uses the top of the last record plus 15, not its bottom; DrawOperationTime adds a
            ' further 25.
            iErrorOffset = iPosition + 15
        End Sub

        ''' <summary>
        ''' Places the caption, input, unit and range in fixed x columns. iLockIt disables only the
        ''' plain text field; the combo box path leaves the field's Enabled state untouched.
        ''' </summary>
        Private Sub DrawParamaterLine(ByRef pPanel As Panel, item As LOGICdriveParameter, iPosition As Integer, iLockIt As Boolean)
            item.TextControl.Location = New Point(30, iPosition)
            item.TextControl.AutoSize = True
            If item.bShowComboBox Then
                pPanel.Controls.Add(item.ComboBox)
                item.ComboBox.Location = New Point(216, iPosition - 5)
                item.ComboBox.Size = New Size(100, 20)
                pPanel.Controls.Add(item.TextFieldControl)
                item.TextFieldControl.Size = New Size(50, 20)
                item.TextFieldControl.Location = New Point(330, iPosition - 5)
            Else
                pPanel.Controls.Add(item.TextFieldControl)
                item.TextFieldControl.Location = New Point(230, iPosition - 5)
                item.TextFieldControl.Size = New Size(86, 20)
                If iLockIt Then
                    item.TextFieldControl.Enabled = False
                Else
                    item.TextFieldControl.Enabled = True
                End If
            End If
            pPanel.Controls.Add(item.BorderControl)
            item.BorderControl.Location = New Point(470, iPosition)
            item.BorderControl.AutoSize = True
            pPanel.Controls.Add(item.UnitControl)
            item.UnitControl.Location = New Point(425, iPosition)
            item.UnitControl.AutoSize = True
            pPanel.Controls.Add(item.TextControl)

            ' Write-protected rows get a red "!" right after the caption, with the shared tooltip
            ' text.
            If item.WriteProtectionEnum = EnumWriteProtection.Yes Then
                Dim lblWriteProtection As New Label
                Dim tipWriteProtection As ToolTip = oWriteProtectedToolTip
                pPanel.Controls.Add(lblWriteProtection)
                lblWriteProtection.Text = "!"
                lblWriteProtection.ForeColor = Drawing.Color.Red
                lblWriteProtection.Font = New Drawing.Font(lblWriteProtection.Font.FontFamily, 10, Drawing.FontStyle.Bold)

                ' Uses the caption's width after it was added to the panel with AutoSize on, so
                ' the mark follows the text length.
                lblWriteProtection.Location = New Point(30 + item.TextControl.Size.Width, iPosition - 3)

                tipWriteProtection.SetToolTip(lblWriteProtection, sWriteProtectedToolTipText)

            End If

            ' Group elements never get the selection checkbox.
            If Not item.bShowGroupElement Then
                If item.bShowChosenCheckBox Then
                    pPanel.Controls.Add(item.ChosenCheckBox)
                    item.ChosenCheckBox.Location = New Point(5, iPosition - 5)

                    ' Only unlocked, writable Parameter rows can be selected; in all other cases
                    ' the box is hidden and also unchecked, so a hidden row cannot stay selected.
                    If item.ParameterTypEnum = EnumParameterType.Parameter AndAlso Not iLockIt AndAlso item.WriteProtectionEnum = EnumWriteProtection.No Then
                        item.ChosenCheckBox.Visible = True
                    Else
                        item.ChosenCheckBox.Visible = False
                        item.ChosenCheckBox.Checked = False
                    End If

                End If
            End If
            pPanel.Update()
        End Sub

        '--------------------------------------------------------------------------------------------------------in error6.5
        Private Sub DrawErrorCodeLine(ByRef pPanel As Panel, item As LOGICdriveParameter, iPosition As Integer, ByRef iCnt As Integer)
            Dim lErrorCodeLabel As New Label
            Dim aTimeArray(4) As Byte
            ' Takes the row's serialized big-endian bytes, which the ERROR_2B1B1B case splits into
            ' fields.
            aTimeArray = ConvertAllToArray(item)


            If item.ParameterTypEnum = EnumParameterType.ERROR_Time Then
                ' CInt throws if the field text is not numeric.
                Dim iTime As Integer = CInt(item.TextFieldControl.Text)

                ' A time record takes two lines: a title, then "Last Time" with its value 25
                ' below.
                iCnt += 2
                ' Splits seconds into days and hh:mm:ss; 90061 seconds gives "1 days and
                ' 01:01:01", since \ binds tighter than Mod.
                Dim sTime As String = iTime \ 86400 & " days and " & Format(iTime \ 3600 Mod 24, "00") & ":" & Format(((iTime \ 60) Mod 60), "00") & ":" & Format(iTime Mod 60, "00")
                lErrorCodeLabel = New Label
                ' Only IDs 13 and 15 get a title; any other ID leaves the title label empty.
                If item.ID = 13 Then
                    lErrorCodeLabel.Text = "Watchdog Error"
                ElseIf item.ID = 15 Then
                    lErrorCodeLabel.Text = "Real Time Clock Error"
                End If
                lErrorCodeLabel.TextAlign = ContentAlignment.TopLeft
                lErrorCodeLabel.Font = New Drawing.Font("Microsoft Sans Serif", lErrorCodeLabel.Font.Size, FontStyle.Bold)
                lErrorCodeLabel.Location = New Point(80, iPosition)
                lErrorCodeLabel.AutoSize = True
                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "Last Time"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(110, iPosition + 25)
                lErrorCodeLabel.Size = New Size(80, 20)

                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = sTime
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(200, iPosition + 25)
                lErrorCodeLabel.Size = New Size(300, 20)
                lErrorCodeLabel.AutoSize = True
                pPanel.Controls.Add(lErrorCodeLabel)
            ElseIf item.ParameterTypEnum = EnumParameterType.DRIVETIME Then
                Dim iDriveTime As Integer = CInt(item.TextFieldControl.Text)
                ' Drive time uses one line, drawn 10 below the record's position.
                iCnt += 1
                Dim sDriveTime As String = iDriveTime \ 86400 & " days and " & Format(iDriveTime \ 3600 Mod 24, "00") & ":" & Format(((iDriveTime \ 60) Mod 60), "00") & ":" & Format(iDriveTime Mod 60, "00")
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "Drive Time "
                lErrorCodeLabel.Font = New Drawing.Font("Microsoft Sans Serif", lErrorCodeLabel.Font.Size, FontStyle.Bold)
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(80, iPosition + 10)
                lErrorCodeLabel.Size = New Size(80, 20)

                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = sDriveTime
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(160, iPosition + 10)
                lErrorCodeLabel.Size = New Size(110, 20)
                pPanel.Controls.Add(lErrorCodeLabel)
            ElseIf item.ParameterTypEnum = EnumParameterType.ERROR_2B1B1B Then
                Dim aErrorCode(1) As Byte
                ' Temperature and voltage come from clsConvert reads of the same serialized array.
                Dim iTemp As Integer = CInt(clsConvert.convertByteArray2UInt(aTimeArray, 2, 1, False))
                Dim iVolt As Integer = CInt(clsConvert.convertByteArray2UInt(aTimeArray, 3, 1, False))

                ' The first two bytes form the error code, shown as hexadecimal after "0x".
                Array.Copy(aTimeArray, aErrorCode, 2)

                ' This record uses three lines: code, temperature and voltage at offsets 0, 25 and
                ' 50.
                iCnt += 3
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "Error Code:"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(110, iPosition)
                lErrorCodeLabel.Size = New Size(80, 20)
                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "0x" & clsConvert.convertBytesToHexString(aErrorCode)
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(200, iPosition)
                lErrorCodeLabel.Size = New Size(48, 20)
                pPanel.Controls.Add(lErrorCodeLabel)


                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "Temp:"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(110, iPosition + 25)
                lErrorCodeLabel.Size = New Size(80, 20)
                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = iTemp.ToString("0") & " [°C]"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(200, iPosition + 25)
                lErrorCodeLabel.Size = New Size(51, 20)
                pPanel.Controls.Add(lErrorCodeLabel)

                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = "Voltage:"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(110, iPosition + 50)
                lErrorCodeLabel.Size = New Size(80, 20)
                pPanel.Controls.Add(lErrorCodeLabel)
                lErrorCodeLabel = New Label
                lErrorCodeLabel.Text = iVolt.ToString("0") & "  [V]"
                lErrorCodeLabel.TextAlign = ContentAlignment.TopRight
                lErrorCodeLabel.Location = New Point(200, iPosition + 50)
                lErrorCodeLabel.Size = New Size(51, 30)
                pPanel.Controls.Add(lErrorCodeLabel)
            Else
                ' Unhandled row types leave without drawing and without advancing iCnt.
                Exit Sub
            End If
            pPanel.Update()
        End Sub

        ''' <summary>
        ''' Shows the operation time passed to DrawMe in the same days and hh:mm:ss form as the
        ''' error times, 25 below iPosition.
        ''' </summary>
        Private Sub DrawOperationTime(ByRef pPanel As Panel, iPosition As Integer, iOperationTime As UInteger)
            Dim lOperationLabel As New Label

            Dim sTime As String = iOperationTime \ 86400 & " days and " & Format(iOperationTime \ 3600 Mod 24, "00") & ":" & Format(((iOperationTime \ 60) Mod 60), "00") & ":" & Format(iOperationTime Mod 60, "00")
            lOperationLabel.Text = "Operation Time "
            lOperationLabel.Font = New Drawing.Font("Microsoft Sans Serif", lOperationLabel.Font.Size, FontStyle.Bold)
            lOperationLabel.TextAlign = ContentAlignment.TopRight
            lOperationLabel.Location = New Point(65, iPosition + 25)
            lOperationLabel.Size = New Size(80, 20)
            lOperationLabel.AutoSize = True


            pPanel.Controls.Add(lOperationLabel)
            lOperationLabel = New Label
            lOperationLabel.Text = sTime
            lOperationLabel.TextAlign = ContentAlignment.TopRight
            lOperationLabel.Location = New Point(165, iPosition + 25)
            lOperationLabel.AutoSize = True
            lOperationLabel.Size = New Size(110, 20)
            ' Bottom padding makes the auto-sized label taller, which leaves space below the last
            ' line when the panel scrolls.
            lOperationLabel.Padding = New Padding(0, 0, 0, 20)
            pPanel.Controls.Add(lOperationLabel)


        End Sub

        ''' <summary>
        ''' Appends one array per row to aArray without clearing it first. Every row is serialized
        ''' even when one is out of range; the result is False if any text field reports an exceeded
        ''' value.
        ''' </summary>
        Public Function ParseDataToAByteArray(ByRef aArray As List(Of Byte())) As Boolean
            Dim aTMP As Byte()
            Dim bNoBreakOuts As Boolean = True
            For Each element In Me
                element.TextFieldControl.checkValidity()
                ' checkValidity has to run first so that _ValueExceeded reflects the current text.
                If element.TextFieldControl._ValueExceeded Then bNoBreakOuts = False
                aTMP = ConvertAllToArray(element)
                aArray.Add(aTMP)
            Next
            Return bNoBreakOuts
        End Function

        ''' <summary>
        ''' Matches arrays to rows by index. With bAllowJump, a shorter list stops the loop and
        ''' later rows keep their text. Without it, aArray.Item throws ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub ParseDataOutOfAByteArray(ByVal aArray As List(Of Byte()), Optional ByVal bAllowJump As Boolean = False)
            BuildParameterReferenceDictionary()
            For iCnt As Integer = 0 To Me.Count - 1
                If bAllowJump And (iCnt = aArray.Count) Then Exit For
                Me.Item(iCnt).TextFieldControl.Text = ConvertAllToString(Me.Item(iCnt), aArray.Item(iCnt))
                Me.Item(iCnt).TextFieldControl.checkValidity()
            Next
        End Sub

        ''' <summary>
        ''' Walks one flat buffer in list order, each row taking the next DataSize bytes, so rows of
        ''' sizes a and b read from offsets 0 and a.
        ''' </summary>
        Public Sub ParseDataOutOfAByteArray(ByVal aArray As Byte(), Optional ByVal bAllowJump As Boolean = False)
            Dim iLocalCounter As Integer = 0
            Dim aTMP As Byte()
            Dim bTypePositionFlag As Boolean = False

            BuildParameterReferenceDictionary()

            For Each item In Me

                ' A new buffer per row, sized to the row, because ConvertAllToString reverses the
                ' whole array and reads from index 0.
                aTMP = New Byte(item.DataSize - 1) {}

                For iCntMyLable As Integer = 0 To item.DataSize - 1

                    ' With bAllowJump, a row that runs past the end stops the whole parse, leaving
                    ' that row and all later rows unchanged. Without it, the index throws
                    ' IndexOutOfRangeException.
                    If bAllowJump AndAlso ((iLocalCounter + iCntMyLable) > aArray.Count - 1) Then
                        bTypePositionFlag = True
                        Exit For
                    End If

                    aTMP(iCntMyLable) = aArray(iLocalCounter + iCntMyLable)
                Next

                If bTypePositionFlag Then Exit For
                item.TextFieldControl.Text = ConvertAllToString(item, aTMP)
                item.TextFieldControl.checkValidity()

                iLocalCounter += item.DataSize
            Next
        End Sub

        ''' <summary>
        ''' Produces the big-endian bytes for a row from its Value string. An optional convert
        ''' function is applied first with True as the direction flag. Only 16- and 32-bit sizes are
        ''' supported.
        ''' </summary>
        Public Function ConvertAllToArray(ByVal oItem As LOGICdriveParameter) As Byte()
            Dim aTMP As Byte()
            Dim sString As String = oItem.Value
            Dim dValueToHandle As Double

            ' CDbl throws InvalidCastException when Value is not numeric.
            If Not oItem.sConvertFunction Is Nothing Then
                dValueToHandle = oItem.sConvertFunction(CDbl(sString), True)
            Else
                dValueToHandle = CDbl(sString)
            End If

            ' CShort, CInt, CUShort and CUInt round the double and throw OverflowException when it
            ' is out of range, for example CUShort(70000).
            Select Case oItem.TextFieldControl._InputDataType
                Case EnhancedTextbox.enInputDataType.signed
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            aTMP = BitConverter.GetBytes(CShort(dValueToHandle))
                            ' Reversal gives most significant byte first: unsigned 16-bit 300
                            ' (0x012C) becomes {&H01, &H2C}.
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            Return aTMP

                        Case EnumDataSize.Bit32
                            aTMP = BitConverter.GetBytes(CInt(dValueToHandle))
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            Return aTMP
                        Case Else
                            ' Any other data size, or any other input type below, ends in this
                            ' generic exception.
                            Throw New Exception("Parsen Failed!")
                    End Select

                Case EnhancedTextbox.enInputDataType.unsigned, EnhancedTextbox.enInputDataType.unsignedHex
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            aTMP = BitConverter.GetBytes(CUShort(dValueToHandle))

                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            Return aTMP
                        Case EnumDataSize.Bit32
                            aTMP = BitConverter.GetBytes(CUInt(dValueToHandle))
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            Return aTMP
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select
                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select
        End Function

        ''' <summary>
        ''' Inverse of ConvertAllToArray: reads a big-endian array into a number, then applies the
        ''' convert function with False as the direction flag, or returns the plain number as text.
        ''' </summary>
        Private Function ConvertAllToString(ByVal oItem As LOGICdriveParameter, ByVal aArray As Byte()) As String
            Dim iValue As Integer
            Dim uiValue As UInteger
            ' Works on a copy, so reversing does not change the caller's array, which may be a
            ' snapshot entry or a shared buffer.
            Dim aTMP As Byte() = CType(aArray.Clone(), Byte())

            Select Case oItem.TextFieldControl._InputDataType
                Case EnhancedTextbox.enInputDataType.signed
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            ' Back to host order before reading: signed 16-bit {&HFF, &HFE} reads
                            ' as 0xFFFE, which is -2.
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            iValue = BitConverter.ToInt16(aTMP, 0)

                        Case EnumDataSize.Bit32
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            iValue = BitConverter.ToInt32(aTMP, 0)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    ' The conversion's result is returned as the display text, so it must produce
                    ' something the text field accepts.
                    If Not oItem.sConvertFunction Is Nothing Then
                        Return oItem.sConvertFunction(iValue, False)
                    Else : Return CStr(iValue)
                    End If

                Case EnhancedTextbox.enInputDataType.unsignedHex, EnhancedTextbox.enInputDataType.unsigned
                    Select Case oItem.DataSize
                        Case EnumDataSize.Bit16
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            uiValue = BitConverter.ToUInt16(aTMP, 0)
                        Case EnumDataSize.Bit32
                            If BitConverter.IsLittleEndian Then Array.Reverse(aTMP)
                            uiValue = BitConverter.ToUInt32(aTMP, 0)
                        Case Else
                            Throw New Exception("Parsen Failed!")
                    End Select

                    If Not oItem.sConvertFunction Is Nothing Then
                        Return oItem.sConvertFunction(uiValue, False)
                    Else : Return CStr(uiValue)
                    End If

                Case Else
                    Throw New Exception("Parsen Failed!")
            End Select

        End Function


    End Class

End Namespace
