' Root object that XmlSerializer reads and writes for the XML log file; Logs stays Nothing until
' it is assigned.
Imports System.Xml.Serialization

Namespace Logging
Public Class clsXMLLogfile

    Private element_logs As List(Of clsGeneralLog)

    ''' <summary>
    ''' Serializing handler
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        

    End Sub

    Public Property Logs() As List(Of clsGeneralLog)
        Get
            Return Me.element_logs
        End Get
        Set(ByVal value As List(Of clsGeneralLog))
            Me.element_logs = value
        End Set
    End Property

End Class
End Namespace
