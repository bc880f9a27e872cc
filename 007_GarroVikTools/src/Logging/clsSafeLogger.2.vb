' Wraps one logger so that logging and Dispose swallow every exception, including the one raised
' when no logger is set; getLogs is not guarded this way.
Namespace Logging
''' <summary>
''' A wrapper around a logger which ignores all underlying exceptions.
''' </summary>
Public Class clsSafeLogger
    Inherits clsAbstractLogger

    Public Sub New(ByVal oLogger As clsAbstractLogger)
        Me.Logger = oLogger
    End Sub

    Private _oLogger As clsAbstractLogger
    Public Property Logger() As clsAbstractLogger
        Get
            Return Me._oLogger
        End Get
        Set(ByVal value As clsAbstractLogger)
            Me._oLogger = value
        End Set
    End Property

    Protected Overrides Sub doLog(Of T As clsGeneralLog)(ByVal log As T)
        Try
            Logger.Log(Of T)(log)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty list when no logger is set; exceptions from the wrapped getLogs pass
    ''' through.
    ''' </summary>
    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        If Me._oLogger Is Nothing Then
            Return New List(Of clsGeneralLog)
        Else
            Return Me.Logger.getLogs()

        End If
    End Function

    Public Overrides Sub Dispose()
        Try
            Me.Logger.Dispose()

        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
