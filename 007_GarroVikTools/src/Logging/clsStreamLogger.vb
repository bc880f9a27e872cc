' Writes each log entry as one line to a caller-supplied TextWriter without flushing; writeLog
' flushes on demand and Dispose flushes and closes the writer.
Imports System.IO

Namespace Logging
Public Class clsStreamLogger
  Inherits clsAbstractLogger

  Private oWriter As TextWriter

  Public Sub New(ByVal writer As TextWriter)
    oWriter = writer
  End Sub

  Public Sub New(ByVal writer As TextWriter, ByVal loglevel As enLogType)
    Me.New(writer)
    LoggingLevel = loglevel
  End Sub

  Public Sub New(ByVal writer As TextWriter, ByVal loglevel As enLogType, ByVal bStrict As Boolean)
    Me.New(writer, loglevel)
    StrictLevel = bStrict
  End Sub

  Public Property Writer() As TextWriter
    Get
      Return oWriter
    End Get
    Set(ByVal value As TextWriter)
      oWriter = value
    End Set
  End Property

  Public Sub writeLog()
    oWriter.Flush()
  End Sub


  Protected Overrides Sub doLog(Of T As clsGeneralLog)(ByVal log As T)
    oWriter.WriteLine(CType(log, clsGeneralLog).ToString)
  End Sub


  Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
    Return New Generic.List(Of clsGeneralLog)
  End Function


  ''' <summary>
  ''' Dispose closes the writer it was given, so the caller must not keep using it; afterwards
  ''' Writer is Nothing and later entries throw until a new writer is assigned.
  ''' </summary>
  Public Overrides Sub Dispose()
    If oWriter IsNot Nothing Then
      oWriter.Flush()
      oWriter.Close()
      oWriter = Nothing
    End If
  End Sub
End Class
End Namespace
