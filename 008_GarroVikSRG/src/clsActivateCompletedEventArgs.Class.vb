''' <summary>
''' Event data of the activation web service's asynchronous call: Result is the activation key or an
''' ERR_8x code.
''' </summary>
Public Class clsActivateCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private ReadOnly results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary()
            Return CType(Me.results(0), String)
        End Get
    End Property
End Class
