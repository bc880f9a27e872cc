' Holds the root logger to which clsMasterLogger.logLog passes every entry.
Namespace Logging
Public Class clsLoggerConfig
  Private oLogger As clsAbstractLogger

  Public Property Logger() As clsAbstractLogger
    Get
      Return oLogger
    End Get
    Set(ByVal value As clsAbstractLogger)
      oLogger = value
    End Set
  End Property
End Class
End Namespace
