' Root object XmlSerializer maps to and from the XML log file; Logs stays Nothing until assigned.
Imports System.Xml.Serialization

Imports Garrovik.Tools.Logging

Namespace Logging
Public Class clsXMLLogfile

  Public Sub New()
  End Sub

  Private element_logs As List(Of clsGeneralLog)

  Public Property Logs() As List(Of clsGeneralLog)
    Get
      Return element_logs
    End Get
    Set(ByVal value As List(Of clsGeneralLog))
      element_logs = value
    End Set
  End Property

End Class
End Namespace
