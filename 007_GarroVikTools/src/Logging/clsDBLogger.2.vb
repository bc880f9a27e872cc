' Hands each log to an IDB store through its insert method; the store is given at construction and
' can be swapped later with setDBStore.
Namespace Logging
Public Class clsDBLogger
    Inherits clsAbstractLogger

    Private _oDBStore As IDB

    Public Sub New(oDBStore As IDB)
        Me._oDBStore = oDBStore
    End Sub

    Public Sub setDBStore(oDBStore As IDB)
        Me._oDBStore = oDBStore
    End Sub

    Protected Overrides Sub doLog(Of T As ILog)(log As T)
        ' With no store set, the log is dropped without an error.
        If _oDBStore IsNot Nothing Then
            _oDBStore.insert(Of ILog)(log)
        End If
    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        ' Returns Nothing rather than a list, so callers must check before iterating.
        Return Nothing
    End Function

    Public Overrides Sub Dispose()

    End Sub

End Class
End Namespace
