' Logger that discards every log: doLog does nothing, getLogs returns a new empty list, and
' Dispose has nothing to release.
Namespace Logging

Public Class clsEmptyLogger
    Inherits clsAbstractLogger

    Public Sub New()
    End Sub

    Protected Overrides Sub doLog(Of T As ILog)(log As T)
    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        Return New List(Of clsGeneralLog)
    End Function

    Public Overrides Sub Dispose()

    End Sub

End Class
End Namespace
