Namespace Logging

''' <summary>
''' Turns a log entry into one line of text. FormatString holds the placeholders {time}, {status},
''' {type}, {app}, {message} and {details}; each is replaced by the entry's value.
''' </summary>
Public Class clsFormatter

    Private strFormat As String = "{time}: {status} {type} {app} {message} {details}"

    Public Sub New()
    End Sub

    Public Property FormatString() As String
        Get
            Return strFormat
        End Get
        Set(ByVal value As String)
            strFormat = value
        End Set
    End Property

    Public Function getFormatString(ByVal log As ILog) As String
        Dim str As String = strFormat
        str = str.Replace("{time}", log.LogTime.ToString("yyyy-MM-dd HH:mm:ss"))
        str = str.Replace("{status}", log.Status.ToString())
        str = str.Replace("{type}", log.LogType.ToString())
        str = str.Replace("{app}", log.Application)
        str = str.Replace("{message}", log.Message)
        str = str.Replace("{details}", log.Details)
        Return str
    End Function

End Class

End Namespace
