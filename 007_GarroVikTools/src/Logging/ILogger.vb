Namespace Logging

''' <summary>
''' A log target. Composite and chain loggers call their children through this interface.
''' </summary>
Public Interface ILogger
    Inherits IDisposable

    Sub doLog(Of T As ILog)(log As T)
    Function getLogs() As List(Of clsGeneralLog)

End Interface

End Namespace
