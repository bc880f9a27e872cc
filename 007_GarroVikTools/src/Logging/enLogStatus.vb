Namespace Logging

''' <summary>
''' Outcome recorded with a log entry.
''' </summary>
Public Enum enLogStatus As Integer
    SUCCESS = 0
    FAILURE = 1
    ''' <summary>Same value as FAILURE (clsLog's init overrides default to it).</summary>
    FAULT = 1
    OTHER = 2
    INFO = 3
    [Error] = 4
    NOK = 5
    NOT_OK = 6
    Handled = 7
    Report_and_Log = 8
End Enum

End Namespace
