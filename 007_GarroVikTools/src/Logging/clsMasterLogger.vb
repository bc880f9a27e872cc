' Process-wide singleton that routes entries into a composite logger holding an XML file logger
' and, when a database delegate is available, a database logger. getInstance creates the one
' instance, whose constructor runs initLog; logLog then gives each entry a formatter and passes it
' to the root logger kept in the shared clsLoggerConfig.
Imports System.Runtime.CompilerServices

Namespace Logging
Public Class clsMasterLogger

  Public Delegate Function delegateLoggingDatabase() As IDB

  Private Shared oLogConfig As clsLoggerConfig
  Private Shared oCompositLogger As clsCompositeLogger

  '  Variable to store precreated instance.
  Private Shared oMasterLogger As clsMasterLogger = Nothing
  ' Object to lock upon, in order to ensure only one thread can access the singleton at once.
  Private Shared ReadOnly padlock0 As New Object


  Private Shared _strScreenshotFullPath As String = ""

  Private Shared dDB As delegateLoggingDatabase = Nothing

  Private Sub New()
    initLog()
  End Sub

#Region "singleton"
  ' The actual method used to access the singleton. This method locks, so that
  ' only one thread can create the instance when needed.
  ' This pattern guarantees that only one instance is created, even in a multi-threaded environment.
  <MethodImpl(MethodImplOptions.Synchronized)> _
  Public Shared Function getInstance(Optional ByVal dLoggingDB As delegateLoggingDatabase = Nothing) As clsMasterLogger
    SyncLock padlock0
      If oMasterLogger Is Nothing Then
        ' The constructor runs initLog before the delegate below is stored, so a database logger
        ' is only added if DatabaseDelegate was set before the first getInstance call.
        oMasterLogger = New clsMasterLogger
      End If
      If dLoggingDB IsNot Nothing Then dDB = dLoggingDB
      Return oMasterLogger
    End SyncLock
  End Function
#End Region

  Public Shared Property DatabaseDelegate() As delegateLoggingDatabase
    Get
      Return dDB
    End Get
    Set(ByVal value As delegateLoggingDatabase)
      dDB = value
    End Set
  End Property

  Public Shared ReadOnly Property Database As IDB
    Get
      If dDB IsNot Nothing Then
        ' The delegate runs on every read, so initLog invokes it twice, once for the check and
        ' once for the constructor argument.
        Return dDB.Invoke
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public Sub initLog()

    ' The composite and its config are built only once, but the code after this block runs on
    ' every call and appends new loggers each time.
    If oLogConfig Is Nothing Then
      oCompositLogger = New clsCompositeLogger(New List(Of clsAbstractLogger))
      oLogConfig = New clsLoggerConfig
      oLogConfig.Logger = oCompositLogger
    End If


    If DatabaseDelegate IsNot Nothing AndAlso Database IsNot Nothing Then
      Dim dblogger As New clsDBLogger(Database)
      addLogger(oCompositLogger, dblogger)
    End If

    ' The path is the result of clsSysInfo.getStartupPath(True) with errorlog.xml appended
    ' directly, no separator added.
    Dim xmllogger As New clsXMLLogger(Utilities.clsSysInfo.getStartupPath(True) & "errorlog.xml")
    addLogger(oCompositLogger, xmllogger)


  End Sub

  Private Shared Property ScreenshotFullPath() As String
    Get
      Return _strScreenshotFullPath
    End Get
    Set(ByVal value As String)
      _strScreenshotFullPath = value
    End Set
  End Property

  Public Sub logLog(Of T As clsGeneralLog)(ByVal oLog As T, Optional ByVal strScreenshotPath As String = "")

    ' A fresh formatter replaces any formatter the caller assigned to the entry.
    oLog.Formatter = getFormatter()
    ScreenshotFullPath = strScreenshotPath

    Try
      oLogConfig.Logger.Log(oLog)
    Catch ex As Exception
      ' Failures anywhere in the logger tree are written to the console and not rethrown, so they
      ' do not reach the caller.
      Console.WriteLine(ex.ToString)
    End Try

  End Sub

  ''' <summary>
  ''' Attaches by the root's runtime type: config and safe-logger roots have their single logger
  ''' replaced, composite and chain roots get it appended; any other object is ignored.
  ''' </summary>
  Private Sub addLogger(ByVal oRootLogger As Object, ByVal logger As clsAbstractLogger)

    If TypeOf oRootLogger Is clsLoggerConfig Then
      CType(oRootLogger, clsLoggerConfig).Logger = logger
    ElseIf TypeOf oRootLogger Is clsSafeLogger Then
      CType(oRootLogger, clsSafeLogger).Logger = logger
    ElseIf TypeOf oRootLogger Is clsCompositeLogger Then
      CType(oRootLogger, clsCompositeLogger).LoggerList.Add(logger)
    ElseIf TypeOf oRootLogger Is clsChainLogger Then
      CType(oRootLogger, clsChainLogger).LoggerList.Add(logger)
    End If

  End Sub

  Private Sub removeLogger(ByVal oRootLogger As Object, ByVal logger As clsAbstractLogger)

    Dim bfree As Boolean = False

    If TypeOf oRootLogger Is clsLoggerConfig Then
      ' Single-logger roots are cleared whatever logger is passed; list roots remove only the
      ' matching logger.
      CType(oRootLogger, clsLoggerConfig).Logger = Nothing
      bfree = True
    ElseIf TypeOf oRootLogger Is clsChainLogger Then
      CType(oRootLogger, clsChainLogger).LoggerList.Remove(logger)
      bfree = True
    ElseIf TypeOf oRootLogger Is clsSafeLogger Then
      CType(oRootLogger, clsSafeLogger).Logger = Nothing
      bfree = True
    ElseIf TypeOf oRootLogger Is clsCompositeLogger Then
      CType(oRootLogger, clsCompositeLogger).LoggerList.Remove(logger)
      bfree = True
    End If

  End Sub


  Private Function getFormatter() As clsFormatter

    Dim formatter As New clsFormatter
    formatter.FormatString = "{time}: {status} {type} {app} {message} {details}"

    Return formatter


  End Function

End Class
End Namespace
