' Appends each log entry as one text line to the file named by FileName, opening and closing the
' file per entry so no handle stays open between calls. resetFile empties that same file.
Imports System.IO

Namespace Logging
Public Class clsFileLogger
  Inherits clsAbstractLogger

  Private _strFilename As String

  Public Sub New(ByVal strFilename As String)
    _strFilename = strFilename
  End Sub

  Public Sub New(ByVal strFilename As String, ByVal oLoglevel As enLogType)
    Me.New(strFilename)
    LoggingLevel = oLoglevel
  End Sub

  Public Sub New(ByVal strFilename As String, ByVal oLoglevel As enLogType, ByVal bStrict As Boolean)
    Me.New(strFilename, oLoglevel)
    StrictLevel = bStrict
  End Sub

  Public Property FileName() As String
    Get
      Return _strFilename
    End Get
    Set(ByVal value As String)
      _strFilename = value
    End Set
  End Property

  Protected Overrides Sub doLog(Of T As clsGeneralLog)(ByVal log As T)
    ' Append creates a missing file and writes at its end; FileShare.Write lets other writers hold
    ' the file open meanwhile.
    Using fs As New FileStream(FileName, FileMode.Append, FileAccess.Write, FileShare.Write)
      Using sw As New StreamWriter(fs)
        sw.WriteLine(CType(log, clsGeneralLog).ToString())
        sw.Flush()
        sw.Close()
      End Using
    End Using
  End Sub


  Public Sub resetFile()
    ' FileMode.Create truncates an existing file, so the file is left empty.
    Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.Write)
      Using sw As New StreamWriter(fs)
        sw.Write(String.Empty)
        sw.Flush()
        sw.Close()
      End Using
    End Using
  End Sub


  Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
    Return New Generic.List(Of clsGeneralLog)
  End Function

  Public Overrides Sub Dispose()

  End Sub


End Class
End Namespace
