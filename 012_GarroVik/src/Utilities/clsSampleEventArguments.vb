' Event arguments carrying one string payload, stored at construction and exposed through Data for
' reading and replacement.
Namespace Utilities
    Public Class clsSampleEventArguments
        Inherits System.EventArgs
        Private m_strData As String

        Public Sub New(ByVal strData As String)
            Me.m_strData = strData
        End Sub

        ''' <summary>
        ''' The setter lets any event handler overwrite the payload after construction.
        ''' </summary>
        Public Property Data() As String
            Get
                Return Me.m_strData
            End Get
            Set(value As String)
                Me.m_strData = value
            End Set
        End Property

    End Class

End Namespace
