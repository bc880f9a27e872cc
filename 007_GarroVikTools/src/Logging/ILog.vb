Namespace Logging

''' <summary>
''' One log entry as the loggers see it. clsGeneralLog is the implementation.
''' </summary>
Public Interface ILog

    Property ID() As Integer
    Property Application() As String
    Property LogTime() As DateTime
    Property Status() As enLogStatus
    Property LogType() As enLogType
    Property Identifier() As String
    Property Message() As String
    Property Details() As String
    Property Environment() As String
    ''' <summary>
    ''' Brackets let the keyword Object serve as the property name.
    ''' </summary>
    Property [Object]() As Object
    ReadOnly Property ObjectString() As String
    Property Formatter() As clsFormatter

    ''' <summary>
    ''' Details come as text here and in the third overload, which also takes the application name,
    ''' and from an exception in the second and fourth; bAquireSysInfo defaults to True in each.
    ''' </summary>
    Sub init(ByVal type As enLogType, ByVal status As enLogStatus, ByVal message As String, ByVal details As String, Optional ByVal bAquireSysInfo As Boolean = True)
    Sub init(ByVal type As enLogType, ByVal status As enLogStatus, ByVal message As String, ByRef ex As Exception, Optional ByVal bAquireSysInfo As Boolean = True)
    Sub init(ByVal app As String, ByVal type As enLogType, ByVal status As enLogStatus, ByVal message As String, ByVal details As String, Optional ByVal bAquireSysInfo As Boolean = True)
    ''' <summary>
    ''' The defaults ERROR and FAILURE hold 0 and 1, the same values as ERROR_APP and FAULT, so
    ''' those names cannot be told apart from them.
    ''' </summary>
    Sub init(ex As Exception, Optional oType As enLogType = enLogType.ERROR, Optional oStatus As enLogStatus = enLogStatus.FAILURE, Optional bAquireSysInfo As Boolean = True)

    ''' <summary>
    ''' The plain clsGeneralLog copy that the XML log file stores.
    ''' </summary>
    Function GetXMLLogObject() As clsGeneralLog

End Interface

End Namespace
