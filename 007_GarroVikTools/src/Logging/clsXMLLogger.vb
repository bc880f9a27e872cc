Imports System.IO
Imports System.Xml.Serialization

Namespace Logging
''' <summary>
''' Keeps every entry in a single XML file so that getLogs can read them back.
''' </summary>
Public Class clsXMLLogger
  Inherits clsAbstractLogger

  Dim strFilename As String

  Public Sub New(ByVal strFilename As String)
    Me.strFilename = strFilename
  End Sub

  Public Sub New(ByVal strFilename As String, ByVal loglevel As enLogType)
    Me.New(strFilename)
    LoggingLevel = loglevel
  End Sub

  Public Sub New(ByVal strFilename As String, ByVal loglevel As enLogType, ByVal bStrict As Boolean)
    Me.New(strFilename, loglevel)
    StrictLevel = bStrict
  End Sub

  Public Property FileName() As String
    Get
      Return strFilename
    End Get
    Set(ByVal value As String)
      strFilename = value
    End Set
  End Property

  ''' <summary>
  ''' Each entry reads the whole file, appends one entry, and rewrites the file, so the cost grows
  ''' with the file size.
  ''' </summary>
  Protected Overrides Sub doLog(Of T As ILog)(ByVal log As T)

    Dim logfile As clsXMLLogfile = Nothing

    If File.Exists(strFilename) Then
      ' readFile returns an empty logfile on any read or parse error. An unreadable file is then
      ' left as it is and this entry is not written.
      logfile = clsXmlLogFileSerializer.readFile(FileName)
      If logfile Is Nothing OrElse logfile.Logs Is Nothing Then Return
    End If

    If logfile Is Nothing Then
      logfile = New clsXMLLogfile
    End If

    If logfile.Logs Is Nothing Then
      logfile.Logs = New List(Of clsGeneralLog)
    End If

    logfile.Logs.Add(log.GetXMLLogObject)

    ' writeFile swallows write errors and returns False.
    clsXmlLogFileSerializer.writeFile(FileName, logfile)


  End Sub

  Public Sub resetFile()
    Try
      ' Delete errors are ignored, so the file may still exist afterwards.
      If File.Exists(strFilename) Then File.Delete(strFilename)
    Catch
    End Try
  End Sub

  Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)

    Try

      Dim logfile As clsXMLLogfile = Nothing

      ' readFile never throws and returns a logfile whose Logs is Nothing on error. An empty
      ' list is returned in that case.
      If File.Exists(strFilename) Then
        logfile = clsXmlLogFileSerializer.readFile(FileName)
        If logfile IsNot Nothing AndAlso logfile.Logs IsNot Nothing Then Return logfile.Logs
      End If

    Catch
    End Try

    Return New Generic.List(Of clsGeneralLog)

  End Function

  Public Overrides Sub Dispose()

  End Sub

End Class
End Namespace
