' Provides one lazily created, process-wide logger that passes every entry on to a composite of
' concrete loggers. The first read of GetInstance runs the private constructor, which calls
' initLog. initLog creates the shared composite and config once, adds a database logger if
' DatabaseDelegate yields a database, and adds an XML file logger. DatabaseDelegate must therefore
' be set before the first GetInstance for database logging to be included. logLog then gives each
' entry a fresh formatter and forwards it through the shared config.
Imports System.Drawing.Imaging
Imports GarroVik.Tools.Utilities


Namespace Logging

Public NotInheritable Class clsMasterLogger

    ''' <summary>
    ''' These are shared and built only once; a later initLog call keeps them and appends further
    ''' loggers to the same composite list.
    ''' </summary>
    Private Shared oLogConfig As clsLoggerConfig
    Private Shared oCompositLogger As clsCompositeLogger

    ''' <summary>
    ''' Singleton Design Pattern.
    ''' </summary> 
    ''' <remarks>Implementation of the Singleton using lazy instance creation and thread safety.
    ''' The instance is created when the Value property is called for the first time.</remarks> 
    Private Shared ReadOnly oMasterLogger As New Lazy(Of clsMasterLogger)(
           Function() New clsMasterLogger,
           System.Threading.LazyThreadSafetyMode.ExecutionAndPublication)

    Private Sub New()
        Call initLog()
    End Sub


    Private Shared _strScreenshotFullPath As String = ""
    Public Shared ReadOnly Property GetInstance() As clsMasterLogger
        Get
            Return oMasterLogger.Value
        End Get
    End Property

    Public Delegate Function delegateLoggingDatabase() As IDB
    Private Shared dDB As delegateLoggingDatabase = Nothing
    Public Shared Property DatabaseDelegate() As delegateLoggingDatabase
        Get
            Return dDB
        End Get
        Set(ByVal value As delegateLoggingDatabase)
            dDB = value
        End Set
    End Property

    ''' <summary>
    ''' The delegate runs on every read, so each access may produce a new IDB instance.
    ''' </summary>
    Public Shared ReadOnly Property Database() As IDB
        Get
            If dDB IsNot Nothing Then
                Return dDB.Invoke
            End If
            Return Nothing
        End Get
    End Property

    Public Sub initLog()
        If oLogConfig Is Nothing Then
            oCompositLogger = New clsCompositeLogger(New List(Of clsAbstractLogger))
            oLogConfig = New clsLoggerConfig
            oLogConfig.Logger = oCompositLogger
        End If

        '' DBLogger
        If DatabaseDelegate IsNot Nothing AndAlso Database IsNot Nothing Then

            ' Database is read again here, so the delegate runs a second time and may return a
            ' different object from the one just tested.
            Dim oDBLogger As New clsDBLogger(Database)

            addLogger(oCompositLogger, oDBLogger)
        End If

        '' XMLLogger
        Dim intODBFormat As Integer = 0
        Dim ostrConfig As String = "C:\LD_Logs\"
        Select Case intODBFormat
            Case 0
                ' The fixed folder is used and created if needed; if creation fails, the XML log
                ' goes under the path from clsSysInfo.getStartupPath instead.
                If Not IO.Directory.Exists(ostrConfig) Then
                    Try
                        IO.Directory.CreateDirectory(ostrConfig)
                    Catch ex As Exception
                        ostrConfig = clsSysInfo.getStartupPath(True)
                    End Try
                End If
            Case Else
                ostrConfig = clsSysInfo.getStartupPath(True)
        End Select

        ' The folder and file name are joined directly, so the folder needs its trailing
        ' separator, as the fixed one has.
        Dim oXMLLogger As New clsXMLLogger(ostrConfig & "errorlog.xml")
        addLogger(oCompositLogger, oXMLLogger)
    End Sub

    Public Sub logLog(Of T As clsGeneralLog)(ByVal oLog As T, Optional strScreenshotPath As String = "")

        oLog.Formatter = getFormatter()

        ' The path is stored in a shared field, so with concurrent calls the last caller's path
        ' wins.
        Me.ScreenshotFullPath = strScreenshotPath

        ' Exceptions from the logger chain are swallowed here.
        Try
            clsMasterLogger.oLogConfig.Logger.Log(Of T)(oLog)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on the root's runtime type. Config and safe-logger roots get their single logger
    ''' replaced, and composite and chain roots get it appended; any other root is left unchanged.
    ''' </summary>
    Private Sub addLogger(ByVal oRootLogger As Object, ByVal logger As clsAbstractLogger)
        If TypeOf oRootLogger Is clsLoggerConfig Then
            DirectCast(oRootLogger, clsLoggerConfig).Logger = logger
        ElseIf TypeOf oRootLogger Is clsSafeLogger Then
            DirectCast(oRootLogger, clsSafeLogger).Logger = logger
        ElseIf TypeOf oRootLogger Is clsCompositeLogger Then
            DirectCast(oRootLogger, clsCompositeLogger).LoggerList.Add(logger)
        ElseIf TypeOf oRootLogger Is clsChainLogger Then
            DirectCast(oRootLogger, clsChainLogger).LoggerList.Add(logger)
        End If
    End Sub


    ''' <summary>
    ''' For config and safe-logger roots the single logger is cleared whatever logger is passed;
    ''' list roots remove only the matching entry.
    ''' </summary>
    Private Sub removeLogger(ByVal oRootLogger As Object, ByVal logger As clsAbstractLogger)
        If TypeOf oRootLogger Is clsLoggerConfig Then
            DirectCast(oRootLogger, clsLoggerConfig).Logger = Nothing
        ElseIf TypeOf oRootLogger Is clsChainLogger Then
            DirectCast(oRootLogger, clsChainLogger).LoggerList.Remove(logger)
        ElseIf TypeOf oRootLogger Is clsSafeLogger Then
            DirectCast(oRootLogger, clsSafeLogger).Logger = Nothing
        ElseIf TypeOf oRootLogger Is clsCompositeLogger Then
            DirectCast(oRootLogger, clsCompositeLogger).LoggerList.Remove(logger)
        End If
    End Sub


    Private Function getFormatter() As clsFormatter
        Dim oFormatter As New clsFormatter
        oFormatter.FormatString = "{time}: {status} {type} {app} {message} {details}"
        Return oFormatter
    End Function

    

    Private Shared Property ScreenshotFullPath() As String
        Get
            Return _strScreenshotFullPath
        End Get
        Set(ByVal value As String)
            _strScreenshotFullPath = value
        End Set
    End Property



End Class

End Namespace
