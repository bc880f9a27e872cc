''' <summary>
''' A CheckedListBox that makes the base class's protected RefreshItem and RefreshItems callable
''' from outside the class.
''' </summary>
Public Class EnhancedCheckedListbox
    Inherits System.Windows.Forms.CheckedListBox

    Public Sub RefreshItem(ByVal index As Integer)
        MyBase.RefreshItem(index)
    End Sub

    Public Overloads Sub RefreshItems()
        MyBase.RefreshItems()
    End Sub

End Class
