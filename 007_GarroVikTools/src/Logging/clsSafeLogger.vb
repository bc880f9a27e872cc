' Wraps another logger so that exceptions from its Log and Dispose, including those from a missing
' inner logger, never reach the caller.
Namespace Logging
Public Class clsSafeLogger
  Inherits clsAbstractLogger

  Private _oLogger As clsAbstractLogger

  Public Sub New(ByVal oLogger As clsAbstractLogger)
    Logger = oLogger
  End Sub

  Public Property Logger() As clsAbstractLogger
    Get
      Return _oLogger
    End Get
    Set(ByVal value As clsAbstractLogger)
      _oLogger = value
    End Set
  End Property

  Protected Overrides Sub doLog(Of T As ILog)(ByVal log As T)
    Try
      Logger.Log(log)
    Catch ex As Exception
      ' Hide Exception
    End Try
  End Sub

  ''' <summary>
  ''' Not wrapped in Try: a Nothing inner logger yields an empty list, but exceptions from the inner
  ''' getLogs propagate.
  ''' </summary>
  Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)

    If _oLogger Is Nothing Then
      Return New Generic.List(Of clsGeneralLog)
    End If

      Return Logger.getLogs()

  End Function

  Public Overrides Sub Dispose()
    Try
      Logger.Dispose()
    Catch ex As Exception
      ' Hide Exception
    End Try
  End Sub

End Class
End Namespace
