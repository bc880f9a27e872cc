' Provides a process-wide logger for quick diagnostic writes that callers need not set up. A
' single instance is built lazily on the first access to GetInstance. Its constructor runs
' initLog, which chooses a folder and creates an XML logger and a file logger there. The shared
' doFastLogging methods build or pass a log to a logLog overload, which writes through the XML
' logger when bXMLLogger is set and through the file logger otherwise. The DebugMode variants do
' the same only while the shared EnableLogging flag, which starts False, is on.
Namespace Logging
Public NotInheritable Class clsFastDebugLogger

    Private Shared oLogConfig As clsLoggerConfig
    Private Shared oXMLLogger As clsXMLLogger
    Private Shared oFileLogger As clsFileLogger

#Region "Singelton"

    'thread safe and lazy loaded
    Private Shared ReadOnly oFastDebugLogger As New Lazy(Of clsFastDebugLogger)(Function() As clsFastDebugLogger
                                                                                    ' ExecutionAndPublication lets only one thread run
                                                                                    ' this factory, so initLog runs once even if several
                                                                                    ' threads make the first call at the same time.
                                                                                    Return New clsFastDebugLogger
                                                                                End Function, Threading.LazyThreadSafetyMode.ExecutionAndPublication)


    Private Shared bXMLLogger As Boolean = False
    Private Shared bEnableLogging As Boolean = False
    Private Shared bUseStartupPath As Boolean = False

    Private Sub New()
        Me.initLog()
    End Sub

    Public Shared ReadOnly Property GetInstance() As clsFastDebugLogger
        Get
            Return oFastDebugLogger.Value
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gates only the DebugMode methods; doFastLogging and logLog write whether or not it is set.
    ''' </summary>
    Public Shared Property EnableLogging As Boolean
        Get
            Return bEnableLogging
        End Get
        Set(value As Boolean)
            bEnableLogging = value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub initLog()
        ' Fixed default folder. If it is missing and cannot be created, the application's startup
        ' path is used instead.
        Dim strFolderPath As String = "C:\LD_Logs\"

        If bUseStartupPath Then
            strFolderPath = Utilities.clsSysInfo.getStartupPath(True)
        Else
            If Not IO.Directory.Exists(strFolderPath) Then
                Try
                    IO.Directory.CreateDirectory(strFolderPath)
                Catch ex As Exception

                    strFolderPath = Utilities.clsSysInfo.getStartupPath(True)

                End Try
            End If
        End If

        ' Both loggers are created in the chosen folder, but each logLog call writes to only one
        ' of them.
        oXMLLogger = New clsXMLLogger(strFolderPath & "fast_errorlog.xml")
        oFileLogger = New clsFileLogger(strFolderPath & "fast_errorlog.log")


    End Sub

    Public Shared Sub doFastLoggingDebugMode(ByVal ex As Exception, Optional ByVal type As enLogType = enLogType.ERROR, Optional ByVal status As enLogStatus = enLogStatus.FAILURE)
        If EnableLogging = True Then
            doFastLogging(ex, type, status)
        End If
    End Sub

    Public Shared Sub doFastLoggingDebugMode(ByVal message As String, ByVal details As String,
                                   Optional ByVal app As String = "CT",
                                   Optional ByVal type As enLogType = enLogType.INFORMATION,
                                   Optional ByVal status As enLogStatus = enLogStatus.SUCCESS)
        If EnableLogging = True Then
            doFastLogging(message, details, app, type, status)
        End If
    End Sub

    Public Shared Sub doFastLogging(ByVal ex As Exception, Optional ByVal type As enLogType = enLogType.ERROR, Optional ByVal status As enLogStatus = enLogStatus.FAILURE)
        GetInstance.logLog(ex, type, status)
    End Sub

    Public Shared Sub doFastLogging(ByVal message As String, ByVal details As String,
                                   Optional ByVal app As String = "CT",
                                   Optional ByVal type As enLogType = enLogType.INFORMATION,
                                   Optional ByVal status As enLogStatus = enLogStatus.SUCCESS)
        With GetInstance
            Dim oLog As New clsGeneralLog
            ' Passing False skips the environment lookup, so these logs carry an empty
            ' Environment, unlike the logLog overloads that build their own log.
            oLog.init(app, type, status, message, details, False)
            .logLog(oLog)
        End With
    End Sub

    Public Sub logLog(ByVal oLog As clsGeneralLog)
        ' Only this overload installs the fixed time/status/type/app/message/details format. The
        ' other overloads leave Formatter empty, so ToString falls back to a default clsFormatter.
        oLog.Formatter = getFormatter()
        ' Any exception during the write is swallowed, so a logging failure never reaches the
        ' caller.
        Try

            If Me.bXMLLogger Then
                oXMLLogger.Log(oLog)
            Else
                oFileLogger.Log(oLog)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub logLog(ByVal ex As Exception, Optional ByVal oType As enLogType = enLogType.ERROR,
                      Optional ByVal oStatus As enLogStatus = enLogStatus.FAILURE)
        Dim oLog As New clsGeneralLog
        ' The exception supplies the application (its source), the message, and the full
        ' inner-exception chain as details; environment info is collected.
        oLog.init(ex, oType, oStatus, True)

        Try
            If Me.bXMLLogger Then
                oXMLLogger.Log(oLog)
            Else
                oFileLogger.Log(oLog)
            End If

        Catch ex1 As Exception

        End Try
    End Sub

    Public Sub logLog(ByVal type As enLogType, ByVal status As enLogStatus,
                      ByVal message As String, ByVal ex As Exception)
        Dim oLog As New clsGeneralLog
        oLog.init(type, status, message, ex, True)

        Try
            If Me.bXMLLogger Then
                oXMLLogger.Log(oLog)
            Else
                oFileLogger.Log(oLog)
            End If
        Catch ex1 As Exception

        End Try
    End Sub

    Public Sub logLog(ByVal type As enLogType, ByVal status As enLogStatus,
                      ByVal message As String, ByVal details As String)
        Dim oLog As New clsGeneralLog
        oLog.init(type, status, message, details, True)
        Try
            If Me.bXMLLogger Then
                oXMLLogger.Log(oLog)
            Else
                oFileLogger.Log(oLog)
            End If
        Catch ex1 As Exception
        End Try

    End Sub

    Private Function getFormatter() As clsFormatter
        Dim oFormatter As New clsFormatter
        ' clsFormatter fills in the placeholders; a new formatter is created on every call.
        oFormatter.FormatString = "{time}: {status} {type} {app} {message} {details}"
        Return oFormatter
    End Function


#End Region

End Class
End Namespace
