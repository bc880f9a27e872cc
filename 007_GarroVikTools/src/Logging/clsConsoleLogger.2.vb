' Writes each log to standard output as its formatted string and keeps no history, so getLogs
' returns a new empty list and Dispose has nothing to release.
Namespace Logging

Public Class clsConsoleLogger
    Inherits clsAbstractLogger

    Public Sub New()
    End Sub

    Public Sub New(loglevel As enLogType)
        Me.LoggingLevel = loglevel
    End Sub

    Public Sub New(loglevel As enLogType, bStrict As Boolean)
        Me.New(loglevel)
        Me.StrictLevel = bStrict
    End Sub

    Protected Overrides Sub doLog(Of T As ILog)(log As T)
        ' The cast requires log to be a clsGeneralLog; any other ILog implementation raises
        ' InvalidCastException.
        System.Console.WriteLine(CType(log, clsGeneralLog).ToString)
    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        Return New List(Of clsGeneralLog)
    End Function

    Public Overrides Sub Dispose()

    End Sub

End Class
End Namespace
