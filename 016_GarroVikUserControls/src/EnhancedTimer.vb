' Windows Forms timer that carries a message string, set through the constructor or Message, and
' hands it to Tick handlers inside a MyEventArgs built on every tick.
Imports System.Windows.Forms

Public Class EnhancedTimer : Inherits Timer
    Sub New()
        MyBase.New()
    End Sub
    Sub New(ByVal strMessage As String)
        MyBase.New()
        _strMessage = strMessage
    End Sub
    Private _strMessage As String
    Public Class MyEventArgs : Inherits EventArgs
        Public Sub New(ByVal strMessage As String)
            Message = strMessage
        End Sub

        Dim _strMessage As String
        Public Property Message() As String
            Get
                Return _strMessage
            End Get
            Set(ByVal value As String)
                _strMessage = value
            End Set
        End Property
    End Class
    Public Property Message() As String
        Get
            Return _strMessage
        End Get
        Set(ByVal value As String)
            _strMessage = value
        End Set
    End Property
    Protected Overrides Sub OnTick(ByVal e As EventArgs)
        ' Built fresh each tick from the current field, so a change to Message shows on the next
        ' tick; handlers must cast e to MyEventArgs to read it.
        Dim args As New MyEventArgs(_strMessage)
        MyBase.OnTick(args)
    End Sub
End Class
