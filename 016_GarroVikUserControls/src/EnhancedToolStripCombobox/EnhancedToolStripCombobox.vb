' Extends the tool strip combo box so that its hosted combo box is owner-drawn, which lets each
' entry be painted in its own text color and the selected entry be highlighted in configurable
' colors. Entries can be plain objects or EnhancedToolStripComboboxItem wrappers. Drawing uses a
' wrapper's TextColor and Value, while a plain object uses the control's ForeColor and its own
' text. The shadowed selection properties unwrap wrappers so that callers get the underlying value
' back. The DrawItem handler is attached in the constructor and detached on disposal.
Imports System.ComponentModel

Namespace EnhancedToolStripCombobox
Public Class EnhancedToolStripCombobox
    Inherits ToolStripComboBox

    ''' <summary>
    ''' These defaults give the selected entry the system highlight background and leave its text in
    ''' the entry's own color; the yellow and blue values are used only when the matching options
    ''' are switched on.
    ''' </summary>
    Dim bHighlightSelectedText As Boolean = False
    Dim oHighlightSelectedTextForeColor As Color = Color.Yellow
    Dim oHighlightSelectedTextBackColor As Color = Color.MediumBlue
    Dim oHighlightSelectedTextBackgroundMethod As EHighlighSelectedTextBackground = EHighlighSelectedTextBackground.Default

    Dim bDisposed As Boolean = False

    ''' <summary>
    ''' Picks what fills a selected entry's background. None paints it with the control's BackColor,
    ''' Default keeps the system highlight that DrawBackground paints, and Userdefined paints
    ''' HighlightSelectedTextBackColor.
    ''' </summary>
    Enum EHighlighSelectedTextBackground
        None
        [Default]
        Userdefined
    End Enum

    Public Sub New()

        MyBase.New()

        ' Without an owner-draw mode the combo box never raises DrawItem, so per-item colors and
        ' highlighting would not appear.
        MyBase.ComboBox.DrawMode = DrawMode.OwnerDrawVariable
        AddHandler ComboBox.DrawItem, AddressOf OnDrawItem

    End Sub

    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub
    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub
    ''' <summary>
    ''' The handler is removed only on an explicit Dispose, not from the finalizer. The Finally
    ''' block marks the control disposed and runs base disposal even if removing the handler throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not bDisposed Then
                If disposing Then
                    RemoveHandler MyBase.ComboBox.DrawItem, AddressOf OnDrawItem
                End If
            End If
        Finally
            bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Protected Sub OnDrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs)

        ' An index of -1 means there is no item to draw, for example the edit area with nothing
        ' selected, so nothing is painted.
        If e.Index >= 0 Then
            ' DrawBackground paints the system highlight for a selected entry; the Select Case
            ' below may paint over it.
            e.DrawBackground()

            Dim oFontBrush As Brush = Nothing
            Dim sText As String = ""
            If TypeOf Me.Items(e.Index) Is EnhancedToolStripComboboxItem Then
                Dim oItem As EnhancedToolStripComboboxItem = DirectCast(Me.Items(e.Index), EnhancedToolStripComboboxItem)
                oFontBrush = New SolidBrush(oItem.TextColor)
                sText = oItem.Value.ToString
            Else
                oFontBrush = New SolidBrush(MyBase.ForeColor)
                sText = Me.Items(e.Index).ToString
            End If

            If CBool(e.State And DrawItemState.Selected) = True Then

                ' The item's own brush is disposed before it is replaced so that no GDI brush is
                ' left undisposed.
                If HighlightSelectedText Then
                    oFontBrush.Dispose()
                    oFontBrush = New SolidBrush(oHighlightSelectedTextForeColor)
                End If

                Select Case HighlightSelectedTextBackgroundMethod
                    Case EHighlighSelectedTextBackground.None
                        Using oBackBrush As New SolidBrush(Me.BackColor)
                            e.Graphics.FillRectangle(oBackBrush, e.Bounds)
                        End Using
                    Case EHighlighSelectedTextBackground.Userdefined
                        Using oBackBrush As New SolidBrush(HighlightSelectedTextBackColor)
                            e.Graphics.FillRectangle(oBackBrush, e.Bounds)
                        End Using
                    Case Else

                End Select

            End If

            ' Text is drawn from the top-left corner of the item bounds with no extra padding or
            ' clipping.
            e.Graphics.DrawString(sText, Me.Font, oFontBrush, e.Bounds.X, e.Bounds.Y)
            oFontBrush.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' A plain object gets a new wrapper with the default black color on every call. That wrapper
    ''' is not the stored item, so changing it does not affect the list.
    ''' </summary>
    Public Shadows ReadOnly Property SelectedItemEnhancedToolStripComboboxItem As EnhancedToolStripComboboxItem
        Get
            If SelectedIndex >= 0 Then
                If TypeOf MyBase.SelectedItem Is EnhancedToolStripComboboxItem Then
                    Return DirectCast(MyBase.SelectedItem, EnhancedToolStripComboboxItem)
                Else
                    Return New EnhancedToolStripComboboxItem(MyBase.SelectedItem)
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The getter returns a wrapper's Value rather than the wrapper itself, so it matches
    ''' SelectedValue.
    ''' </summary>
    Public Shadows Property SelectedItem As Object
        Get
            If SelectedIndex >= 0 Then
                If TypeOf MyBase.SelectedItem Is EnhancedToolStripComboboxItem Then
                    Return DirectCast(MyBase.SelectedItem, EnhancedToolStripComboboxItem).Value
                Else
                    Return MyBase.SelectedItem
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(value As Object)
            ' A wrapper is selected directly, and a raw value that is itself in Items is selected
            ' as is. Otherwise the loop looks for a wrapper whose Value equals the raw value,
            ' selects that wrapper and stops. Any exception from these assignments is caught and
            ' ignored, so the setter never throws.
            Try
                If TypeOf value Is EnhancedToolStripComboboxItem Then
                    MyBase.SelectedItem = value
                ElseIf Not MyBase.Items Is Nothing Then
                    If MyBase.Items.Contains(value) Then
                        MyBase.SelectedItem = value
                    Else
                        For Each oObject As Object In MyBase.Items
                            If TypeOf oObject Is EnhancedToolStripComboboxItem Then
                                Dim oItem As EnhancedToolStripComboboxItem = DirectCast(oObject, EnhancedToolStripComboboxItem)
                                If oItem.Value IsNot Nothing Then
                                    If oItem.Value.Equals(value) Then
                                        MyBase.SelectedItem = oObject
                                        Exit For
                                    Else
                                        MyBase.SelectedItem = value
                                    End If
                                Else
                                    MyBase.SelectedItem = value
                                End If
                            Else
                                MyBase.SelectedItem = value
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Shadows ReadOnly Property SelectedValue As Object
        Get
            If SelectedIndex >= 0 Then
                If TypeOf MyBase.SelectedItem Is EnhancedToolStripComboboxItem Then
                    Return DirectCast(MyBase.SelectedItem, EnhancedToolStripComboboxItem).Value
                Else
                    Return MyBase.SelectedItem
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' With no selection this returns an empty string, not Nothing.
    ''' </summary>
    Public Shadows ReadOnly Property SelectedText As String
        Get
            If SelectedIndex >= 0 Then
                If TypeOf MyBase.SelectedItem Is EnhancedToolStripComboboxItem Then
                    Return DirectCast(MyBase.SelectedItem, EnhancedToolStripComboboxItem).Value.ToString
                Else
                    Return MyBase.SelectedItem.ToString
                End If
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' The returned collection belongs to a fresh ComboBox that is not attached to anything, so it
    ''' is a snapshot, and adding to it does not change this control. For example, the items "A" and
    ''' a wrapper holding 5 come back as a new wrapper holding "A" plus the same wrapper holding 5.
    ''' </summary>
    Public Shadows ReadOnly Property ItemsEnhancedToolStripComboboxItem As ComboBox.ObjectCollection
        Get
            Dim oCollection As New ComboBox.ObjectCollection(New ComboBox())
            ' The upper bound is Count - 1, so an empty list yields a zero-length array and an
            ' empty collection.
            Dim oComboBoxItems(MyBase.Items.Count - 1) As Object
            MyBase.Items.CopyTo(oComboBoxItems, 0)
            oComboBoxItems.ToList.ForEach(Sub(oObject As Object)
                                              Select Case True
                                                  Case TypeOf oObject Is EnhancedToolStripComboboxItem
                                                      oCollection.Add(oObject)
                                                  Case Else
                                                      oCollection.Add(New EnhancedToolStripComboboxItem(oObject))
                                              End Select
                                          End Sub)
            Return oCollection
        End Get
    End Property

    ''' <summary>
    ''' The DefaultValue attributes match the field initializers, so the designer serializes only
    ''' values that have changed. The setters only store the value, and the change shows the next
    ''' time an item is drawn.
    ''' </summary>
    <DefaultValue(GetType(EHighlighSelectedTextBackground), "Default")>
    <Description("Highlight selected text back color method")>
    <Category("UserDefined Settings")>
    Public Property HighlightSelectedTextBackgroundMethod As EHighlighSelectedTextBackground
        Get
            Return oHighlightSelectedTextBackgroundMethod
        End Get
        Set(value As EHighlighSelectedTextBackground)
            oHighlightSelectedTextBackgroundMethod = value
        End Set
    End Property

    <DefaultValue(GetType(Color), "MediumBlue")>
    <Description("Highlight selected text back color")>
    <Category("UserDefined Settings")>
    Public Property HighlightSelectedTextBackColor As Color
        Get
            Return oHighlightSelectedTextBackColor
        End Get
        Set(value As Color)
            oHighlightSelectedTextBackColor = value
        End Set
    End Property

    <DefaultValue(GetType(Color), "Yellow")>
    <Description("Highlight selected text fore color")>
    <Category("UserDefined Settings")>
    Public Property HighlightSelectedTextForeColor As Color
        Get
            Return oHighlightSelectedTextForeColor
        End Get
        Set(value As Color)
            oHighlightSelectedTextForeColor = value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False")>
    <Description("Use highlight color for selected text (fore color)")>
    <Category("UserDefined Settings")>
    Public Property HighlightSelectedText As Boolean
        Get
            Return bHighlightSelectedText
        End Get
        Set(value As Boolean)
            bHighlightSelectedText = value
        End Set
    End Property

End Class
End Namespace
