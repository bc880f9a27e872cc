' Holds a single clsAbstractLogger reference through a plain read/write property.
Namespace Logging

Public Class clsLoggerConfig

    Private oLogger As clsAbstractLogger

    Public Property Logger As clsAbstractLogger
        Get
            Return oLogger
        End Get
        Set(value As clsAbstractLogger)
            oLogger = value
        End Set
    End Property

End Class
End Namespace
