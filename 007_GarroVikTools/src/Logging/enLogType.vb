Namespace Logging

''' <summary>
''' Kind of a log entry. Loggers and the exception report compare types with &lt;=, so a lower value
''' is more important: ERROR &lt; WARNING &lt; INFORMATION &lt; DEBUG. Settings store the number, and
''' a missing setting gives 0 (ERROR).
''' </summary>
Public Enum enLogType As Integer
    Critical = -3
    Exception = -2
    enuError = -1
    [ERROR] = 0
    ''' <summary>Same value as ERROR (clsLog's init overrides default to it).</summary>
    ERROR_APP = 0
    WARNING = 1
    NOTICE = 2
    INFORMATION = 3
    ACTIVITY_APP = 4
    General = 5
    DEBUG = 6
End Enum

End Namespace
