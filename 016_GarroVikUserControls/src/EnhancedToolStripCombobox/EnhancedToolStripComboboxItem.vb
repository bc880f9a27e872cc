' Wraps an arbitrary object together with a text color and a tag so that the owner-drawn combo box
' can paint each entry in its own color. The combo box reads TextColor when drawing and unwraps
' Value for its selection properties.
Imports System.Drawing

Namespace EnhancedToolStripCombobox
Public Class EnhancedToolStripComboboxItem

    Dim oInternalObject As Object
    ''' <summary>
    ''' Constructors without a color argument leave the text black, and the tag stays Nothing unless
    ''' a tag overload is used.
    ''' </summary>
    Dim oTextColor As Color = Color.Black
    Dim oInternalTag As Object

    Public Sub New(oObject As Object)
        oInternalObject = oObject
    End Sub

    Public Sub New(oObject As Object, oColor As Color)
        oInternalObject = oObject
        oTextColor = oColor
    End Sub

    Public Sub New(oObject As Object, oColor As Color, oTag As Object)
        oInternalObject = oObject
        oTextColor = oColor
        oInternalTag = oTag
    End Sub

    Public Sub New(oObject As Object, oTag As Object)
        oInternalObject = oObject
        oInternalTag = oTag
    End Sub

    Public Property Value As Object
        Get
            Return oInternalObject
        End Get
        Set(value As Object)
            oInternalObject = value
        End Set
    End Property

    Public Property TextColor As Color
        Get
            Return oTextColor
        End Get
        Set(value As Color)
            oTextColor = value
        End Set
    End Property

    Public Property Tag As Object
        Get
            Return oInternalTag
        End Get
        Set(value As Object)
            oInternalTag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped object's text, so the wrapper appears and sorts like the object it
    ''' holds.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Value.ToString
    End Function
End Class
End Namespace
