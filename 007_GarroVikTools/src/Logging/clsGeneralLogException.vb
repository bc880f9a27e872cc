' Exception carrying a message and, optionally, the ILog entry it concerns.
Namespace Logging
Public Class clsGeneralLogException
    Inherits Exception

    Private log As ILog

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, log As ILog)
        MyBase.New(strMessage)
        Me.log = log
    End Sub

End Class
End Namespace
