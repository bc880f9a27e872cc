Namespace Logging

''' <summary>
''' Base of every logger. Log checks the entry's type against LoggingLevel and hands it to doLog.
''' Without StrictLevel the level is ignored and every entry is logged; with StrictLevel only types
''' up to LoggingLevel (lower = more important) are logged.
''' </summary>
Public MustInherit Class clsAbstractLogger
    Implements ILogger

    Private _oLoggingLevel As enLogType = enLogType.INFORMATION
    Private _bStrictLevel As Boolean = False

    Public Property LoggingLevel() As enLogType
        Get
            Return _oLoggingLevel
        End Get
        Set(ByVal value As enLogType)
            _oLoggingLevel = value
        End Set
    End Property

    Public Property StrictLevel() As Boolean
        Get
            Return _bStrictLevel
        End Get
        Set(ByVal value As Boolean)
            _bStrictLevel = value
        End Set
    End Property

    Public Function IsLoggable(ByVal type As enLogType) As Boolean
        Return Not _bStrictLevel OrElse type <= _oLoggingLevel
    End Function

    Public Sub Log(Of T As ILog)(ByVal log As T)
        If IsLoggable(log.LogType) Then
            doLog(log)
        End If
    End Sub

    Protected MustOverride Sub doLog(Of T As ILog)(log As T) Implements ILogger.doLog

    Public MustOverride Function getLogs() As List(Of clsGeneralLog) Implements ILogger.getLogs

    Public MustOverride Sub Dispose() Implements IDisposable.Dispose

End Class

End Namespace
