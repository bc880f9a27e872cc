' Builds one HTML fragment from text, font, colour, image, link, table and raw-markup settings
' held in fields that callers set beforehand. The HTML property calls GenerateHTML on every read,
' and GenerateHTML works in stages. It wraps the text in font tags, an image and an alignment
' block, then in the chosen style tag. After that it appends the table, the link and the extra
' markup. Last, it turns each control character outside script blocks into a break tag. Table
' content comes from the addTableRow overloads, and its sizing comes from setDefaultTableRowSize.
' Each row is a list of STableRow cells whose values pass through a shared character-replacement
' table.
Imports System.Web

Namespace Utilities
	Public Class clsGenerateHTMLText
		''' <summary>
		''' Holds the text after the character replacement done in the Text setter, not the raw
		''' input.
		''' </summary>
		Private strText As String = ""
		Private strHTMLCode As String = ""
		Private oHTMLCodePos As enHTMLCodePos = enHTMLCodePos.BEFORE
		''' <summary>
		''' Becomes True only when ForeColor or BackColor is assigned, even if the colour assigned
		''' is the same. This lets GenerateHTML emit the style wrapper when there is no text and no
		''' image.
		''' </summary>
		Private bColorStyleSet As Boolean = False
		Private clrBackColor As Color
		Private clrForeColor As Color
		Private oFont As New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
		Private oStyleTag As enStyleTag = enStyleTag.SPAN
		Private oTextAlignment As enElementAlignment = enElementAlignment.LEFT
		Private bImageIsReplacement As Boolean = False
		''' <summary>
		''' Holds either an image path or, when bImageIsReplacement is True, ready-made image markup
		''' that is inserted as-is.
		''' </summary>
		Private strImagePfad As String = ""
		Private strImageName As String = ""
		Private oImageAlignment As enImageAlignment = enImageAlignment.LEFT
		Private strLinkName As String = ""
		Private strLinkPfad As String = ""
		Private oRowSizeType As enTableSizeUnit = enTableSizeUnit.ABSOLUTE
		Private oRowSizeDefinition As enTableSizeDefinition = enTableSizeDefinition.DEFAULT_ROWS
		''' <summary>
		''' Entry i applies to cell i of a row. The addTableRow overloads copy it into new cells,
		''' and GenerateHTML reads it again when building the column group and per-cell sizes.
		''' </summary>
		Private lstDefaultRowWidth As New List(Of Integer)
		Private lstDefaultRowHeight As New List(Of Integer)
		''' <summary>
		''' Outer list is the table rows in output order; each inner list holds that row's cells
		''' from left to right.
		''' </summary>
		Private lstTableRows As List(Of List(Of STableRow))
		Private intTableBorder As Integer = 0
		Private iCellSpacing As Integer = 0
		Private iCellPadding As Integer = 0
		''' <summary>
		''' Written unchanged as the SIZE attribute of the FONT tag opened in every table cell.
		''' </summary>
		Private intTableFontSize As Integer = 2
		''' <summary>
		''' Raw attribute text placed inside the opening TABLE tag after the BORDER attribute,
		''' separated by a space.
		''' </summary>
		Private sTableTag As String = ""

		Public Sub New()
			Me.lstDefaultRowWidth = New List(Of Integer)
			Me.lstDefaultRowHeight = New List(Of Integer)
			Me.lstTableRows = New List(Of List(Of STableRow))
		End Sub


		''' <summary>
		''' Raw markup that is not escaped. GenerateHTML puts it in front of or behind everything
		''' else, depending on HTMLCodePos. It still goes through the break-tag conversion, so its
		''' line breaks become break tags.
		''' </summary>
		Public Property HTMLCode() As String
			Get
				Return Me.strHTMLCode
			End Get
			Set(ByVal value As String)
				Me.strHTMLCode = value
			End Set
		End Property


		Public Property HTMLCodePos() As enHTMLCodePos
			Get
				Return Me.oHTMLCodePos
			End Get
			Set(ByVal value As enHTMLCodePos)
				Me.oHTMLCodePos = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für den eigentlichen Text
		' ***********************************************************************************************
		Public Property Text() As String
			Get
				Return Me.strText
			End Get
			Set(ByVal value As String)
				' Runs the shared replacement table over the value, so the getter returns the
				' replaced text rather than what was assigned.
				Me.strText = STableRow.repaceHTMLCharacters(value)
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für die Schiftart
		' ***********************************************************************************************
		Public Property Font() As Font
			Get
				Return Me.oFont
			End Get
			Set(ByVal value As Font)
				Me.oFont = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für die Schiftfarbe
		' ***********************************************************************************************
		Public Property ForeColor() As Color
			Get
				Return Me.clrForeColor
			End Get
			Set(ByVal value As Color)
				Me.clrForeColor = value
				' Any assignment switches on the colour style, which GenerateHTML uses to decide
				' whether to emit the style wrapper at all.
				bColorStyleSet = True
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für die Hintergrundfarbe
		' ***********************************************************************************************
		Public Property BackColor() As Color
			Get
				Return Me.clrBackColor
			End Get
			Set(ByVal value As Color)
				Me.clrBackColor = value
				bColorStyleSet = True
			End Set
		End Property
		' ***********************************************************************************************
		' * Property um die Grafik einzufügen
		' ***********************************************************************************************
		Public Property ImageName() As String
			Get
				Return Me.strImageName
			End Get
			Set(ByVal value As String)
				Me.strImageName = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property um den Bildpfad zu speichern
		' ***********************************************************************************************
		Public Property ImagePfad() As String
			Get
				Return Me.strImagePfad
			End Get
			Set(ByVal value As String)
				Me.strImagePfad = value
			End Set
		End Property

		''' <summary>
		''' When True, ImagePfad is treated as complete markup rather than a path, and no img tag is
		''' built around it.
		''' </summary>
		Public Property ImageIsReplacement() As Boolean
			Get
				Return Me.bImageIsReplacement
			End Get
			Set(ByVal value As Boolean)
				Me.bImageIsReplacement = value
			End Set
		End Property

		' ***********************************************************************************************
		' * Property für die Grafikausrichtung oder wenn kein Bild angegeben Ausrichtung des Textes
		' ***********************************************************************************************
		Public Property ImageAlignment() As enImageAlignment
			Get
				' Only used as the align attribute of the image, written as the enum name (for
				' example align=LEFT); text alignment comes from TextAlignment.
				Return Me.oImageAlignment
			End Get
			Set(ByVal value As enImageAlignment)
				Me.oImageAlignment = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für die Textausrichtung
		' ***********************************************************************************************
		Public Property TextAlignment() As enElementAlignment
			Get
				Return Me.oTextAlignment
			End Get
			Set(ByVal value As enElementAlignment)
				Me.oTextAlignment = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für den Bezeichnung des Links
		' ***********************************************************************************************
		Public Property LinkName() As String
			Get
				Return Me.strLinkName
			End Get
			Set(ByVal value As String)
				Me.strLinkName = value
			End Set
		End Property
		' ***********************************************************************************************
		' * Property für den Pfad den man verlinken will.
		' ***********************************************************************************************
		Public Property LinkPfad() As String
			Get
				Return Me.strLinkPfad
			End Get
			Set(ByVal value As String)
				Me.strLinkPfad = value
			End Set
		End Property

		' ***********************************************************************************************
		' * Property die den HMTL Style-Tag definiert
		' ***********************************************************************************************
		Public Property StyleTag() As enStyleTag
			Get
				Return Me.oStyleTag
			End Get
			Set(ByVal value As enStyleTag)
				Me.oStyleTag = value
			End Set
		End Property

		''' <summary>
		''' ABSOLUTE writes sizes as bare numbers, PERCENT appends a percent sign, so a width of 30
		''' becomes "30%".
		''' </summary>
		Public Property RowSizeUnitType() As enTableSizeUnit
			Get
				Return Me.oRowSizeType
			End Get
			Set(ByVal value As enTableSizeUnit)
				Me.oRowSizeType = value
			End Set
		End Property

		''' <summary>
		''' DEFAULT_ROWS emits a column group once per table. ROW_SPECIFIC writes WIDTH and HEIGHT
		''' on each cell instead.
		''' </summary>
		Public Property RowSizeDefinition() As enTableSizeDefinition
			Get
				Return Me.oRowSizeDefinition
			End Get
			Set(ByVal value As enTableSizeDefinition)
				Me.oRowSizeDefinition = value
			End Set
		End Property

		''' <summary>
		''' Written as CELLSPACING only when greater than zero, so zero or negative values leave the
		''' attribute out. CellPadding follows the same rule.
		''' </summary>
		Public Property CellSpacing() As Integer
			Get
				Return Me.iCellSpacing
			End Get
			Set(ByVal value As Integer)
				Me.iCellSpacing = value
			End Set
		End Property

		Public Property CellPadding() As Integer
			Get
				Return Me.iCellPadding
			End Get
			Set(ByVal value As Integer)
				Me.iCellPadding = value
			End Set
		End Property

		Public Property TableBorder() As Integer
			Get
				Return Me.intTableBorder
			End Get
			Set(ByVal value As Integer)
				Me.intTableBorder = value
			End Set
		End Property

		Public Property TableFontSize() As Integer
			Get
				Return Me.intTableFontSize
			End Get
			Set(ByVal value As Integer)
				Me.intTableFontSize = value
			End Set
		End Property

		Public Property TableTag() As String
			Get
				Return Me.sTableTag
			End Get
			Set(ByVal value As String)
				Me.sTableTag = value
			End Set
		End Property

		' ***********************************************************************************************
		' * Properties
		' ***********************************************************************************************
		' * Property für den Rückgabewert als String
		' ***********************************************************************************************
		Public ReadOnly Property HTML() As String
			Get
				' Regenerates the whole fragment on every read, so two reads after a setting
				' change return different markup.
				Return Me.GenerateHTML
			End Get
		End Property


		''' <summary>
		''' Adds a one-cell row. The cell takes the first default width when one is set; otherwise
		''' its width is 0, which HasWidth treats as no width.
		''' </summary>
		Public Sub addTableRow(ByVal strKey As String)
			Dim lstRows As New List(Of STableRow)
			If Me.lstDefaultRowWidth.Count > 0 Then
				lstRows.Add(New STableRow(strKey, Me.lstDefaultRowWidth(0)))
			Else
				lstRows.Add(New STableRow(strKey))
			End If
			Me.lstTableRows.Add(lstRows)
		End Sub

		''' <summary>
		''' Adds a one-cell row using the given cell unchanged; default widths are not applied.
		''' </summary>
		Public Sub addTableRow(ByVal oRow As STableRow)
			Dim lstRows As New List(Of STableRow) From {oRow}
			Me.lstTableRows.Add(lstRows)
		End Sub
		''' <summary>
		''' Cell i gets default width i when the default list is long enough. For example, defaults
		''' {40} give the key width 40 and the value width 0.
		''' </summary>
		Public Sub addTableRow(ByVal strKey As String, ByVal strValue As String)
			Dim lstRows As New List(Of STableRow)
			If Me.lstDefaultRowWidth.Count > 0 Then
				lstRows.Add(New STableRow(strKey, Me.lstDefaultRowWidth(0)))
				If Me.lstDefaultRowWidth.Count > 1 Then
					lstRows.Add(New STableRow(strValue, Me.lstDefaultRowWidth(1)))
				Else
					lstRows.Add(New STableRow(strValue))
				End If
			Else
				lstRows.Add(New STableRow(strKey))
				lstRows.Add(New STableRow(strValue))
			End If
			Me.lstTableRows.Add(lstRows)
		End Sub
		''' <summary>
		''' Same width rule as the two-value overload, extended to a third cell that uses default
		''' width index 2.
		''' </summary>
		Public Sub addTableRow(ByVal strKey As String, ByVal strValue As String, ByVal strValue2 As String)
			Dim lstRows As New List(Of STableRow)
			If Me.lstDefaultRowWidth.Count > 0 Then
				lstRows.Add(New STableRow(strKey, Me.lstDefaultRowWidth(0)))
				If Me.lstDefaultRowWidth.Count > 1 Then
					lstRows.Add(New STableRow(strValue, Me.lstDefaultRowWidth(1)))
				Else
					lstRows.Add(New STableRow(strValue))
				End If
				If Me.lstDefaultRowWidth.Count > 2 Then
					lstRows.Add(New STableRow(strValue2, Me.lstDefaultRowWidth(2)))
				Else
					lstRows.Add(New STableRow(strValue2))
				End If
			Else
				lstRows.Add(New STableRow(strKey))
				lstRows.Add(New STableRow(strValue))
				lstRows.Add(New STableRow(strValue2))
			End If
			Me.lstTableRows.Add(lstRows)
		End Sub
		Public Sub addTableRow(ByVal oRow As STableRow, ByVal oRow2 As STableRow)
			Dim lstRows As New List(Of STableRow) From {
				oRow,
				oRow2
			}
			Me.lstTableRows.Add(lstRows)
		End Sub
		Public Sub addTableRow(ByVal oRow As STableRow, ByVal oRow2 As STableRow, ByVal oRow3 As STableRow)
			Dim lstRows As New List(Of STableRow) From {
				oRow,
				oRow2,
				oRow3
			}
			Me.lstTableRows.Add(lstRows)
		End Sub
		''' <summary>
		''' One cell per string in list order, with width taken from the same position in the
		''' default widths. An empty list adds a row with no cells.
		''' </summary>
		Public Sub addTableRow(ByVal lstValues As List(Of String))
			Dim lstRows As New List(Of STableRow)
			Dim iPos As Integer = 0
			For Each sValue As String In lstValues
				If Me.lstDefaultRowWidth.Count > iPos Then
					lstRows.Add(New STableRow(sValue, Me.lstDefaultRowWidth(iPos)))
				Else
					lstRows.Add(New STableRow(sValue))
				End If
				iPos += 1
			Next
			Me.lstTableRows.Add(lstRows)
		End Sub

		''' <summary>
		''' Stores the caller's list reference, so cells the caller later adds to that list appear
		''' in the output.
		''' </summary>
		Public Sub addTableRow(ByVal lstRows As List(Of STableRow))
			Me.lstTableRows.Add(lstRows)
		End Sub

		''' <summary>
		''' Keeps the caller's lists by reference rather than copying them. Cells already added keep
		''' the widths they were given, while the column group and per-cell sizes read the new lists
		''' at generation time.
		''' </summary>
		Public Sub setDefaultTableRowSize(ByVal oTableWidthType As enTableSizeDefinition, ByVal oType As enTableSizeUnit, ByVal lstRowsWidth As List(Of Integer), ByVal lstRowHeigth As List(Of Integer))
			Me.RowSizeDefinition = oTableWidthType
			Me.RowSizeUnitType = oType
			Me.lstDefaultRowWidth = lstRowsWidth
			Me.lstDefaultRowHeight = lstRowHeigth
		End Sub
		Public Sub setDefaultTableRowSize(ByVal oTableWidthType As enTableSizeDefinition, ByVal oType As enTableSizeUnit, ByVal intRowOneWidth As Integer, ByVal intRowOneHeight As Integer)
			Me.RowSizeDefinition = oTableWidthType
			Me.RowSizeUnitType = oType
			Me.lstDefaultRowWidth = New List(Of Integer) From {
				intRowOneWidth
			}
			Me.lstDefaultRowHeight = New List(Of Integer) From {
				intRowOneHeight
			}
		End Sub
		''' <summary>
		''' Changes only the size definition and unit; existing default width and height lists stay
		''' as they are.
		''' </summary>
		Public Sub setDefaultTableRowSize(ByVal oTableWidthType As enTableSizeDefinition, ByVal oType As enTableSizeUnit)
			Me.RowSizeDefinition = oTableWidthType
			Me.RowSizeUnitType = oType
		End Sub
		''' <summary>
		''' Replaces both default lists with two-entry lists, so rows of two cells match them
		''' exactly under ROW_SPECIFIC.
		''' </summary>
		Public Sub setDefaultTableRowSize(ByVal oTableWidthType As enTableSizeDefinition, ByVal oRowType As enTableSizeUnit, ByVal intRowOneWidth As Integer, ByVal intRowOneHeight As Integer, ByVal intRowTwoWidth As Integer, ByVal inRowTwoHeight As Integer)
			Me.RowSizeDefinition = oTableWidthType
			Me.RowSizeUnitType = oRowType
			Me.lstDefaultRowWidth = New List(Of Integer) From {
				intRowOneWidth,
				intRowTwoWidth
			}
			Me.lstDefaultRowHeight = New List(Of Integer) From {
				intRowOneHeight,
				inRowTwoHeight
			}
		End Sub
		' ***********************************************************************************************
		' * Function für die Ausgabe als HMTL-Block
		' * es wird ein Body-Block erstellt der diverse Optionen erlaubt
		' ***********************************************************************************************
		Public Function GenerateHTML() As String
			' Built in stages. Text is wrapped in font tags, then an image and an alignment block,
			' then the style tag. After that come the table, link and extra markup, and finally
			' control characters become break tags.
			Dim sbTemp As New System.Text.StringBuilder()
			Dim sTemp As String = Me.Text
			Dim oFont As Font
			' Starts with the replaced text, so every later wrapping step inserts at position 0
			' and appends at the end around it.
			sbTemp.Append(Me.Text)
			Dim iScriptStartIndex As Integer
			Dim iScriptEndIndex As Integer
			' Da es sonst sinnlos wäre wird nur bearbeitet wenn Text, Grafik oder Farben vorhanden sind
			If Me.Text <> "" Or Me.ImagePfad <> "" Or Me.bColorStyleSet Then
				' Fonteinstellungen abfragen und Fontart, eventuell vorhandene Grafik, die Textausrichtung und den Text einfügen
				oFont = Me.Font
				' Font tags and alignment are only added when there is text or an image; colour
				' alone goes straight to the style wrapper.
				If Me.Text <> "" Or Me.ImagePfad <> "" Then
					If oFont.Bold Then
						' Each later check wraps the earlier result, so bold plus italic text "x"
						' becomes "<i><b>x</b></i>", and strikeout ends up outermost.
						sbTemp.Insert(0, "<b>")
						sbTemp.Append("</b>")
					End If
					If oFont.Italic Then
						sbTemp.Insert(0, "<i>")
						sbTemp.Append("</i>")
					End If
					If oFont.Underline Then
						sbTemp.Insert(0, "<u>")
						sbTemp.Append("</u>")
					End If
					If oFont.Strikeout Then
						sbTemp.Insert(0, "<s>")
						sbTemp.Append("</s>")
					End If
					If Me.ImagePfad <> "" Then
						' Inserts the ready markup before the text. An align attribute is added
						' only when the markup has no "align" in any letter case and contains a
						' '>' after its first character.
						If ImageIsReplacement Then
							Dim sbTempImage As String = Me.ImagePfad
							If Not Me.ImagePfad.ToLower.Contains("align") AndAlso Me.ImagePfad.IndexOf(">") > 0 Then
								' The attribute goes just before the first '>', so "<img
								' src=a.png>" with LEFT becomes "<img src=a.png align=LEFT>".
								sbTempImage = sbTempImage.Insert(Me.ImagePfad.IndexOf(">"), " align=" & Me.ImageAlignment.ToString)
							End If
							sbTemp.Insert(0, sbTempImage)
						Else
							' Builds an img tag in front of the text, using the path as source,
							' ImageName as alt text and the image alignment name as align.
							sbTemp.Insert(0, "<img src=" & Chr(34) & Me.ImagePfad & Chr(34) & " alt=" & Chr(34) & Me.ImageName &
										  Chr(34) & " align=" & Me.ImageAlignment.ToString & ">")
						End If
					End If

					' Wraps text and image together, so the alignment block is outside the image
					' and font tags.
					Select Case Me.TextAlignment
						Case enElementAlignment.LEFT
							sbTemp.Insert(0, "<p align=" & Chr(34) & "LEFT" & Chr(34) & ">")
							sbTemp.Append("</p>")
						Case enElementAlignment.CENTER
							sbTemp.Insert(0, "<center>")
							sbTemp.Append("</center>")
						Case enElementAlignment.RIGHT
							sbTemp.Insert(0, "<p align=" & Chr(34) & "RIGHT" & Chr(34) & ">")
							sbTemp.Append("</p>")
					End Select
				End If
				oFont = Nothing
				' Chooses the outer wrapper; its colours and font always come from the current
				' properties, even when only one colour was set.
				Select Case Me.StyleTag
					'******************************************************************************************************************
					'* Style Span wird verwendet
					'******************************************************************************************************************
					Case enStyleTag.SPAN
						' The invariant culture keeps the decimal point, so a size of 8.25 is
						' always written as "8.25pt" whatever the current culture.
						sbTemp.Insert(0, "<span style = " & Chr(34) & "Color: " & ColorTranslator.ToHtml(Me.ForeColor) &
						"; Background-Color: " & ColorTranslator.ToHtml(Me.BackColor) & "; font-size: " & Me.Font.Size.ToString(System.Globalization.CultureInfo.InvariantCulture) & "pt; font-family: " &
						Me.Font.Name & Chr(34) & ">")
						sbTemp.Append("</span>")
					'******************************************************************************************************************
					'* Style Style wird verwendet
					'******************************************************************************************************************
					Case enStyleTag.STYLE
						' Discards everything built so far and places only the Text value in an h1
						' heading, so font tags, image and alignment do not appear in this mode.
						sbTemp = New System.Text.StringBuilder()
						sbTemp.Append("<head>" & "<style type=" & Chr(34) & "text/css" & Chr(34) & "> h1 {color: " & ColorTranslator.ToHtml(Me.ForeColor) &
										"; font-size: " & Me.Font.Size & "pt; font-family: " & Me.Font.Name & "; Background-color: " &
										ColorTranslator.ToHtml(Me.BackColor) & "} " & "</style>" & "</head>" & "<body>")
						' Adding 6, the length of "<body>", puts the heading directly after the
						' opening body tag.
						sbTemp.Insert(sbTemp.ToString.IndexOf("<body>") + 6, "<h1>" & Me.Text & "</h1></body>")
					'******************************************************************************************************************
					'* Style Font wird verwendet
					'******************************************************************************************************************
					Case enStyleTag.FONT
						' Wraps the content in a body tag carrying the background colour and a
						' font tag carrying colour, size in points and face.
						sbTemp.Insert(0, "<body bgcolor = " & ColorTranslator.ToHtml(Me.BackColor) & ">" & "<font color = " &
																ColorTranslator.ToHtml(Me.ForeColor) & " POINT-SIZE = " & Me.Font.SizeInPoints &
																"pt" & " face = " & Chr(34) & Me.Font.Name & Chr(34) & ">")
						sbTemp.Append("</font>" & "</body>")
				End Select
			End If
			' The table is appended after the styled text block, so it sits outside the span, font
			' or body wrapper built above.
			If lstTableRows.Count > 0 Then
				Dim sTableUnit As String = ""
				Select Case RowSizeUnitType
					Case enTableSizeUnit.ABSOLUTE
						sTableUnit = ""
					Case enTableSizeUnit.PERCENT
						sTableUnit = "%"
				End Select
				' TableTag text follows BORDER inside the same opening tag, before the optional
				' padding and spacing attributes.
				sbTemp.Append("<TABLE BORDER=" & Chr(34) & Me.TableBorder & Chr(34) & IIf(Me.TableTag <> "", " " & Me.TableTag, ""))
				If Me.CellPadding > 0 Then
					sbTemp.Append(" CELLPADDING=" & Chr(34) & Me.CellPadding & Chr(34))
				End If
				If Me.CellSpacing > 0 Then
					sbTemp.Append(" CELLSPACING=" & Chr(34) & Me.CellSpacing & Chr(34))
				End If
				sbTemp.Append(">")
				' Default widths win over cell widths. For example, defaults {30, 70} give two col
				' elements with widths 30 and 70 no matter what the cells hold.
				If Me.RowSizeDefinition = enTableSizeDefinition.DEFAULT_ROWS Then
					sbTemp.Append("<colgroup>")
					If Me.lstDefaultRowWidth.Count > 0 Then
						For Each iWidth As Integer In Me.lstDefaultRowWidth
							sbTemp.Append("<col width=" & Chr(34) & iWidth & sTableUnit & Chr(34) & ">")
						Next
					Else
						' Without default widths, the cells of the first row supply the column
						' widths, including zero widths from cells built without one.
						For Each oRow As STableRow In Me.lstTableRows(0)
							sbTemp.Append("<col width=" & Chr(34) & oRow.Width & sTableUnit & Chr(34) & ">")
						Next
					End If
					' Heights are chosen the same way as widths, from the defaults first, else
					' from the first row's cells, and are emitted as further col elements.
					If Me.lstDefaultRowHeight.Count > 0 Then
						For Each iHeigth As Integer In Me.lstDefaultRowHeight
							sbTemp.Append("<col height=" & Chr(34) & iHeigth & sTableUnit & Chr(34) & ">")
						Next
					Else
						For Each oRow As STableRow In Me.lstTableRows(0)
							sbTemp.Append("<col height=" & Chr(34) & oRow.Height & sTableUnit & Chr(34) & ">")
						Next
					End If

					sbTemp.Append("</colgroup>")
				End If
				For Each oTableRows As List(Of STableRow) In Me.lstTableRows
					sbTemp.Append("<TR>")
					For iRow As Integer = 0 To oTableRows.Count - 1
						If oTableRows(iRow).IsHeaderCell Then
							sbTemp.Append("<TH")
						Else
							sbTemp.Append("<TD")
						End If
						' Default sizes are used only when their count equals this row's cell
						' count. For example, defaults {30, 70} apply to a two-cell row, while a
						' three-cell row falls back to each cell's own size above zero.
						If Me.RowSizeDefinition = enTableSizeDefinition.ROW_SPECIFIC Then
							If Me.lstDefaultRowWidth.Count > 0 And Me.lstDefaultRowWidth.Count = oTableRows.Count Then
								sbTemp.Append(" WIDTH=" & Chr(34) & Me.lstDefaultRowWidth.Item(iRow) & sTableUnit & Chr(34))
							Else
								If oTableRows(iRow).HasWidth Then
									sbTemp.Append(" WIDTH=" & Chr(34) & oTableRows(iRow).Width & sTableUnit & Chr(34))
								End If
							End If
							If Me.lstDefaultRowHeight.Count > 0 And Me.lstDefaultRowHeight.Count = oTableRows.Count Then
								sbTemp.Append(" HEIGHT=" & Chr(34) & Me.lstDefaultRowHeight.Item(iRow) & sTableUnit & Chr(34))
							Else
								If oTableRows(iRow).HasHeight Then
									sbTemp.Append(" HEIGHT=" & Chr(34) & oTableRows(iRow).Height & sTableUnit & Chr(34))
								End If
							End If
						End If
						' The background colour is written only for cells that opt in through
						' UseColors, so a cell's BackColor alone has no effect.
						If oTableRows(iRow).UseColors Then
							sbTemp.Append(" BGCOLOR=" & Chr(34) & clsTools.getHTMLColor(oTableRows(iRow).BackColor) & Chr(34))
						End If
						If oTableRows(iRow).NoWrap Then
							sbTemp.Append(" NOWRAP")
						End If
						' ALIGN and VALIGN are always written, using the enum names. A cell
						' created without alignment gets LEFT and TOP, the first enum members.
						sbTemp.Append(" ALIGN=" & Chr(34) & oTableRows(iRow).Alignment.ToString & Chr(34))
						sbTemp.Append(" VALIGN=" & Chr(34) & oTableRows(iRow).VerticalAlignment.ToString & Chr(34))
						' Spans of 0 or 1 are left out, so only real spans produce COLSPAN or
						' ROWSPAN.
						If oTableRows(iRow).ColSpan > 1 Then
							sbTemp.Append(" COLSPAN=" & Chr(34) & oTableRows(iRow).ColSpan & Chr(34))
						End If
						If oTableRows(iRow).RowSpan > 1 Then
							sbTemp.Append(" ROWSPAN=" & Chr(34) & oTableRows(iRow).RowSpan & Chr(34))
						End If
						sbTemp.Append(">")
						' Each cell opens its own FONT tag using the table font size and the face
						' of the main Font property.
						sbTemp.Append("<FONT SIZE=" & Chr(34) & Me.TableFontSize & Chr(34) & " FACE=" & Chr(34) & Me.Font.Name & Chr(34) & ">")
						Dim sbTempRow As New System.Text.StringBuilder
						sbTempRow.Append(oTableRows(iRow).Value.ToString)
						' Same wrapping order as for the main text: the last style checked is
						' outermost, and FONT and the cell tag close after all of them.
						If oTableRows(iRow).Style_Bold Then
							sbTempRow.Insert(0, "<b>")
							sbTempRow.Append("</b>")
						End If
						If oTableRows(iRow).Style_Italic Then
							sbTempRow.Insert(0, "<i>")
							sbTempRow.Append("</i>")
						End If
						If oTableRows(iRow).Style_Underline Then
							sbTempRow.Insert(0, "<u>")
							sbTempRow.Append("</u>")
						End If
						If oTableRows(iRow).Style_Strikeout Then
							sbTempRow.Insert(0, "<s>")
							sbTempRow.Append("</s>")
						End If
						sbTempRow.Append("</FONT>")
						If oTableRows(iRow).IsHeaderCell Then
							sbTempRow.Append("</TH>")
						Else
							sbTempRow.Append("</TD>")
						End If
						sbTemp.Append(sbTempRow)
					Next
					sbTemp.Append("</TR>")
				Next
				sbTemp.Append("</TABLE>")
			End If
			' The link is appended after the table, with LinkName as its visible text; an empty
			' LinkName yields an anchor with no text.
			If Me.LinkPfad <> "" Then
				sbTemp.Append("<A HREF=" & Chr(34) & Me.LinkPfad & Chr(34) & ">" & Me.LinkName & "</A>")
			End If
			' Placed last so that BEFORE puts the extra markup ahead of even the style wrapper,
			' and AFTER puts it behind link and table.
			If Me.HTMLCode <> "" Then
				Select Case Me.HTMLCodePos
					Case enHTMLCodePos.BEFORE
						sbTemp.Insert(0, Me.HTMLCode)
					Case enHTMLCodePos.AFTER
						sbTemp.Append(Me.HTMLCode)
				End Select
			End If

			' Control characters are replaced on the finished string, which also covers text,
			' table values and extra markup.
			Dim strHTML As String = sbTemp.ToString

			' Alle Script-Bereiche unangetastet übernehmen
			' das heißt beim einsetzen der Zeilenumbrüche nicht beachten
			With strHTML.ToLower
				' Searching a lowercased copy lets "<SCRIPT" and "</Script>" match too. Adding 9
				' to the position of the nine-character closing tag puts the resume point just
				' past that tag.
				iScriptStartIndex = .IndexOf("<script")
				iScriptEndIndex = .IndexOf("</script>")
				If iScriptEndIndex >= 0 Then iScriptEndIndex += 9
			End With
			Dim i As Integer = 0
			' Walks the string by index while it grows. Script blocks are skipped whole, and each
			' control character elsewhere becomes a break tag.
			Do While i < strHTML.Length
				' The jump fires on the first index past a script start, provided an end tag
				' exists and does not reach the end of the string.
				If iScriptStartIndex >= 0 And iScriptEndIndex >= 0 AndAlso i > iScriptStartIndex AndAlso
					iScriptEndIndex < strHTML.Length Then
					With strHTML.ToLower
						' Setting i to one before the resume point lets the i += 1 at the bottom
						' land exactly on the first character after the closing tag.
						i = iScriptEndIndex - 1
						iScriptStartIndex = .IndexOf("<script", iScriptEndIndex)
						iScriptEndIndex = .IndexOf("</script>", iScriptEndIndex)
						If iScriptEndIndex >= 0 Then iScriptEndIndex += 9
					End With
				Else
					' Each control character is replaced separately, so "a" CR LF "b" becomes
					' "a<br><br>b".
					If Char.IsControl(strHTML(i)) Then
						strHTML = strHTML.Remove(i, 1)
						strHTML = strHTML.Insert(i, "<br>")
						' Replacing one character with four shifts everything after it by three,
						' so pending script positions and i move by three to stay aligned.
						If iScriptStartIndex > i Then iScriptStartIndex += 3
						If iScriptEndIndex > i Then iScriptEndIndex += 3
						i = i + 3
					End If
				End If
				i += 1
			Loop
			Return strHTML
		End Function

		Enum enStyleTag
			SPAN
			FONT
			STYLE
		End Enum

		Public Enum enHTMLCodePos
			BEFORE
			AFTER
		End Enum

		Enum enTableSizeUnit
			ABSOLUTE
			PERCENT
		End Enum

		Enum enTableSizeDefinition
			DEFAULT_ROWS
			ROW_SPECIFIC
		End Enum

		Enum enElementAlignment
			LEFT
			CENTER
			RIGHT
		End Enum

		Enum enElementAlignmentVertical
			TOP
			MIDDLE
			BOTTOM
		End Enum

		Enum enImageAlignment
			LEFT
			RIGHT
			TOP
			MIDDLE
			BOTTOM
		End Enum

		''' <summary>
		''' Despite its name, each value of this structure is one table cell, and a table row is a
		''' list of these.
		''' </summary>
		Public Structure STableRow
			Private sValue As String
			''' <summary>
			''' Spans are written only when greater than 1; the default of 0 means no span.
			''' </summary>
			Public ColSpan, RowSpan As Integer
			Public Height, Width As Integer
			Public IsHeaderCell As Boolean
			Public NoWrap As Boolean
			Public Alignment As enElementAlignment
			Public VerticalAlignment As enElementAlignmentVertical
			Public UseColors As Boolean
			Public BackColor As Color
			Public CellSpacing As Integer
			Public CellPadding As Integer
			Public Style_Bold As Boolean
			Public Style_Italic As Boolean
			Public Style_Underline As Boolean
			Public Style_Strikeout As Boolean
			''' <summary>
			''' Shared by all cells and by the Text property; each key found in a value is replaced
			''' by its mapped string.
			''' </summary>
			Private Shared dicCharacterHTMLReplacement As New Dictionary(Of String, String)
			''' <summary>
			''' Each constructor refills the replacement table before assigning Value, so the Value
			''' setter finds it populated.
			''' </summary>
			Public Sub New(ByVal sValue As String, iWidth As Integer, iColSpan As Integer, iRowSpan As Integer, bIsHeader As Boolean)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = iWidth
				Me.ColSpan = iColSpan
				Me.RowSpan = iRowSpan
				Me.IsHeaderCell = bIsHeader
			End Sub
			Public Sub New(ByVal sValue As String, iWidth As Integer, iColSpan As Integer, iRowSpan As Integer)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = iWidth
				Me.ColSpan = iColSpan
				Me.RowSpan = iRowSpan
			End Sub
			Public Sub New(ByVal sValue As String, iWidth As Integer, iColSpan As Integer)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = iWidth
				Me.ColSpan = iColSpan
			End Sub
			Public Sub New(ByVal sValue As String, iWidth As Integer)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = iWidth
			End Sub
			''' <summary>
			''' Width is set to 0, which HasWidth reports as no width, so this cell contributes no
			''' WIDTH attribute.
			''' </summary>
			Public Sub New(ByVal sValue As String)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = 0
			End Sub
			Public Sub New(ByVal sValue As String, bBold As Boolean, bItalic As Boolean, bUnderline As Boolean, bStrikeout As Boolean)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = 0
				Me.Style_Bold = bBold
				Me.Style_Italic = bItalic
				Me.Style_Underline = bUnderline
				Me.Style_Strikeout = bStrikeout
			End Sub
			Public Sub New(ByVal sValue As String, oAlignment As enElementAlignment, oVerticalAlignment As enElementAlignmentVertical)
				fillCharacterHTMLReplacement()
				Me.Value = sValue
				Me.Width = 0
				Me.Alignment = oAlignment
				Me.VerticalAlignment = oVerticalAlignment
			End Sub
			''' <summary>
			''' Returns an empty string for a default-constructed cell whose value was never set, so
			''' output code can call ToString on it.
			''' </summary>
			Public Property Value As String
				Get
					If sValue Is Nothing Then
						Return ""
					Else
						Return sValue
					End If
				End Get
				Set(value As String)
					' Uses whatever table is currently loaded. A cell assigned before any
					' constructor or repaceHTMLCharacters call gets no replacement, because the
					' shared table starts empty.
					sValue = repaceHTMLCharacter(value)
				End Set
			End Property
			Public ReadOnly Property HasWidth As Boolean
				Get
					Return Width > 0
				End Get
			End Property
			Public ReadOnly Property HasHeight As Boolean
				Get
					Return Height > 0
				End Get
			End Property
			''' <summary>
			''' Builds a new dictionary on every call rather than filling it once, so all callers
			''' see the same entries.
			''' </summary>
			Private Shared Sub fillCharacterHTMLReplacement()
				dicCharacterHTMLReplacement = New Dictionary(Of String, String) From {
					{"°", "&#176"},
					{"²", "&#178"},
					{"³", "&#179"},
					{"µ", "&#181"},
					{"Â", ""}
				}
			End Sub
			''' <summary>
			''' Public entry that reloads the table before replacing, used by the outer class's Text
			''' setter.
			''' </summary>
			Public Shared Function repaceHTMLCharacters(sString As String) As String
				fillCharacterHTMLReplacement()
				Return repaceHTMLCharacter(sString)
			End Function
			Private Shared Function repaceHTMLCharacter(sString As String) As String
				' Null and empty strings are returned unchanged; other strings go through each
				' table entry in turn.
				If sString <> "" Then
					For Each oCharacterHTMLReplacement As KeyValuePair(Of String, String) In dicCharacterHTMLReplacement
						sString = sString.Replace(oCharacterHTMLReplacement.Key, oCharacterHTMLReplacement.Value)
					Next
				End If
				Return sString
			End Function
		End Structure

	End Class
End Namespace
