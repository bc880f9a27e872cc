''' <summary>
''' Raises its Tick event with a MyEventArgs holding a stored message string, set through the
''' constructor or the Message property, so Tick handlers read it by casting the EventArgs they
''' receive.
''' </summary>
Public Class EnhancedTimer
    Inherits Timer

    Private _strMessage As String

    ''' <summary>
    ''' Leaves the message as Nothing, so ticks pass Nothing until Message is set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(strMessage As String)
        _strMessage = strMessage
    End Sub

    Public Class MyEventArgs
        Inherits EventArgs

        Private _strMessage As String

        Public Sub New(strMessage As String)
            Message = strMessage
        End Sub

        Public Property Message As String
            Get
                Return _strMessage
            End Get
            Set(strMessage As String)
                _strMessage = strMessage
            End Set
        End Property
    End Class

    Public Property Message As String
        Get
            Return _strMessage
        End Get
        Set(strMessage As String)
            _strMessage = strMessage
        End Set
    End Property

    Protected Overrides Sub OnTick(ByVal e As System.EventArgs)
        ' The message is read again on each tick, so a change made through Message shows up on the
        ' next tick.
        Dim args As EnhancedTimer.MyEventArgs = New EnhancedTimer.MyEventArgs(_strMessage)
        MyBase.OnTick(args)
    End Sub

End Class
