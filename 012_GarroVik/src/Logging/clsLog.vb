Imports Garrovik.SQLDBXMLStore

Namespace Logging

    ''' <summary>
    ''' Log item for log'ing events or errors in the systems
    ''' </summary>
    ''' <remarks></remarks>
    <clsClassDescriptorAttribut(enTableNames.Log)>
    Public Class clsLog
        Inherits Tools.Logging.clsGeneralLog

#Region "Private members"

        ''' <summary>
        ''' Every init resets this to -1, matching the -1 default in the ID field descriptor below.
        ''' </summary>
        Private intID As Integer
        Private strApp As String
        Private oDate As Date

        Private oStatus As Tools.Logging.enLogStatus
        Private oType As Tools.Logging.enLogType
        Private strID As String
        Private strMessage As String
        Private strDetails As String
        Private strEnvironment As String
        Private obj As Object
        Private oFormatter As Tools.Logging.clsFormatter

#End Region

#Region "New(...)"

        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            ' init and setIdentifier are overridable and run from here, so a subclass override
            ' executes before that subclass's own field initialisers have run.
            Call init()
        End Sub

        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="message"></param>
        ''' <param name="bAquireSysInfo">querying System information can take a long time(~5seconds), if not needed turn it of with =false</param>
        ''' <remarks></remarks>
        Sub New(type As Tools.Logging.enLogType, message As String, Optional bAquireSysInfo As Boolean = True)
            ' Each constructor only forwards to the init overload with the same parameters.
            ' bAquireSysInfo defaults to True, so callers pay for the system query unless they
            ' pass False.
            Call init(type, message, bAquireSysInfo)
        End Sub


        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="details"></param>
        ''' <remarks></remarks>
        Sub New(type As Tools.Logging.enLogType,
                status As Tools.Logging.enLogStatus,
                message As String,
                details As String,
                Optional bAquireSysInfo As Boolean = True)
            Call init(type, status, message, details, bAquireSysInfo)
        End Sub

        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="ex"></param>
        ''' <remarks></remarks>
        Sub New(type As Tools.Logging.enLogType,
                status As Tools.Logging.enLogStatus,
                message As String,
                ByRef ex As System.Exception,
                Optional bAquireSysInfo As Boolean = True)
            ' ex is passed on to init, which reads its whole InnerException chain into Details.
            Call init(type, status, message, ex, bAquireSysInfo)
        End Sub


        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <param name="app"></param>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="details"></param>
        ''' <remarks></remarks>
        Sub New(app As String,
                type As Tools.Logging.enLogType,
                status As Tools.Logging.enLogStatus,
                message As String,
                details As String,
                Optional bAquireSysInfo As Boolean = True)
            Call init(app, type, status, message, details, bAquireSysInfo)
        End Sub

        ''' <summary>
        ''' new clsLog
        ''' </summary>
        ''' <param name="ex">Exception</param>
        ''' <param name="oType">Logtype</param>
        ''' <param name="oStatus">LogStatus</param>
        ''' <remarks></remarks>
        Sub New(ex As System.Exception,
                Optional oType As Tools.Logging.enLogType = Tools.Logging.enLogType.ERROR_APP,
                Optional oStatus As Tools.Logging.enLogStatus = Tools.Logging.enLogStatus.FAULT,
                Optional bAquireSysInfo As Boolean = True)
            ' ex must not be Nothing, because init reads ex.Source and ex.Message from it
            ' directly.
            Call init(ex, oType, oStatus, bAquireSysInfo)
        End Sub

#Region "init(...)"
        ''' <summary>
        ''' make a Clean default init
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub init()
            ' Unlike the other overloads, this one sets Environment to an empty string and never
            ' queries system information.
            intID = -1
            strApp = "ConfigTool"
            oDate = Date.Now
            oStatus = Tools.Logging.enLogStatus.INFO
            oType = Tools.Logging.enLogType.ACTIVITY_APP
            strMessage = String.Empty
            strDetails = String.Empty
            strEnvironment = String.Empty
            ' Identifier is taken from the shared value at this moment; changing that value later
            ' does not touch this entry.
            Call setIdentifier()
        End Sub

        ''' <summary>
        ''' init the log
        ''' </summary>
        ''' <param name="type">the log type</param>
        ''' <param name="message">the log message</param>
        ''' <param name="bAquireSysInfo">query more system Info? Can take ~ 5 seconds</param>
        ''' <remarks></remarks>
        Public Overrides Sub init(type As Tools.Logging.enLogType, message As String, Optional bAquireSysInfo As Boolean = True)
            ' Status is fixed to INFO here; use an overload with a status parameter to log
            ' anything else.
            intID = -1
            strApp = "ConfigTool"
            oDate = Date.Now
            oStatus = Tools.Logging.enLogStatus.INFO
            oType = type
            strMessage = message
            strDetails = ""
            ' When bAquireSysInfo is False, strEnvironment is not assigned. A new object keeps
            ' Nothing, and a re-initialised one keeps its previous environment text.
            If bAquireSysInfo Then
                strEnvironment = Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
            End If

            Call setIdentifier()
        End Sub

        ''' <summary>
        ''' init the log
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="details"></param>
        ''' <param name="bAquireSysInfo"></param>
        ''' <remarks></remarks>
        Public Overrides Sub init(type As Tools.Logging.enLogType,
                                  status As Tools.Logging.enLogStatus,
                                  message As String,
                                  details As String,
                                  Optional bAquireSysInfo As Boolean = True)
            intID = -1
            strApp = "ConfigTool"
            oDate = Date.Now
            oStatus = status
            oType = type
            strMessage = message
            strDetails = details
            If bAquireSysInfo Then
                strEnvironment = Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
            End If

            Call setIdentifier()
        End Sub


        ''' <summary>
        ''' init the log
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="ex"></param>
        ''' <param name="bAquireSysInfo"></param>
        ''' <remarks></remarks>
        Public Overrides Sub init(type As Tools.Logging.enLogType,
                                  status As Tools.Logging.enLogStatus,
                                  message As String,
                                  ByRef ex As System.Exception,
                                  Optional bAquireSysInfo As Boolean = True)
            intID = -1
            strApp = "ConfigTool"
            oDate = Date.Now
            oStatus = status
            oType = type
            strMessage = message
            If bAquireSysInfo Then
                strEnvironment = Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
            End If


            ' Appends instead of assigning. On a new object Details is just the exception text,
            ' but calling init again on the same object keeps the earlier details in front.
            strDetails += getExceptionString(ex)
            Call setIdentifier()
        End Sub


        ''' <summary>
        ''' init the log
        ''' </summary>
        ''' <param name="app"></param>
        ''' <param name="type"></param>
        ''' <param name="status"></param>
        ''' <param name="message"></param>
        ''' <param name="details"></param>
        ''' <param name="bAquireSysInfo">querying System information can take a long time(~5seconds), if not needed turn it off with =false</param>
        ''' <remarks></remarks>
        Public Overrides Sub init(app As String,
                                  type As Tools.Logging.enLogType,
                                  status As Tools.Logging.enLogStatus,
                                  message As String,
                                  details As String,
                                  Optional bAquireSysInfo As Boolean = True)

            intID = -1
            strApp = app
            oDate = Date.Now
            oStatus = status
            oType = type
            strMessage = message
            strDetails = details
            If bAquireSysInfo Then
                strEnvironment = Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
            End If

            Call setIdentifier()
        End Sub


        ''' <summary>
        ''' init the log
        ''' </summary>
        ''' <param name="ex">Exception</param>
        ''' <param name="oType">Logtype</param>
        ''' <param name="oStatus">LogStatus</param>
        ''' <remarks></remarks>
        Public Overrides Sub init(ex As System.Exception,
                                  Optional oType As Tools.Logging.enLogType = Tools.Logging.enLogType.ERROR_APP,
                                  Optional oStatus As Tools.Logging.enLogStatus = Tools.Logging.enLogStatus.FAULT,
                                  Optional bAquireSysInfo As Boolean = True)
            intID = -1
            ' Application comes from the exception's Source, not from the fixed ConfigTool name
            ' used by the other overloads.
            strApp = ex.Source
            oDate = Date.Now
            ' Me. is required because the oStatus and oType parameters hide the fields of the same
            ' name; without it the parameters would be assigned to themselves.
            Me.oStatus = oStatus
            Me.oType = oType
            strMessage = ex.Message
            If bAquireSysInfo Then
                strEnvironment = Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
            End If
            ' Same append behaviour as the other exception overload: earlier Details survive a
            ' repeated init.
            Me.strDetails += getExceptionString(ex)

            Call setIdentifier()
        End Sub
#End Region

#End Region

#Region "Public Sub"

        ''' <summary>
        ''' Shared across every clsLog in the process; once set, all entries initialised afterwards
        ''' use it as their Identifier.
        ''' </summary>
        Private Shared sIdentifier As String = ""

        ''' <summary>
        ''' Affects only logs whose init runs after this call; existing entries keep the identifier
        ''' they were given.
        ''' </summary>
        Public Shared Sub setIdentifier(sID As String)
            sIdentifier = sID
        End Sub

        ''' <summary>
        ''' Set the Id field
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub setIdentifier()
            Dim str As String = String.Format("{0} {1}", "ConfigTool :", My.Application.Info.Version.ToString(4))
            ' In Visual Basic, Nothing compares equal to "", so setIdentifier(Nothing) also falls
            ' back to the default text.
            If Not sIdentifier = "" Then
                str = sIdentifier
            End If
            strID = str
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Unique ID number of the log
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.Log, True)>
        Public Overrides Property ID() As Integer
            Get
                Return intID
            End Get
            Set(value As Integer)
                intID = value
            End Set
        End Property

        ''' <summary>
        ''' Application which generates the log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Application", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides Property Application() As String
            Get
                Return strApp
            End Get
            Set(value As String)
                strApp = value
            End Set
        End Property

        ''' <summary>
        ''' time information of the log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Date", GetType(Date), "", False, enTableNames.Log, False)>
        Public Overrides Property LogTime() As Date
            Get
                Return oDate
            End Get
            Set(value As Date)
                oDate = value
            End Set
        End Property

        ''' <summary>
        ''' status indicator of the log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Status", GetType(Integer), -1, False, enTableNames.Log, False)>
        Public Overrides Property Status() As Tools.Logging.enLogStatus
            Get
                Return oStatus
            End Get
            Set(value As Tools.Logging.enLogStatus)
                oStatus = value
            End Set
        End Property

        ''' <summary>
        ''' type indicator of the log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Type", GetType(Integer), -1, False, enTableNames.Log, False)>
        Public Overrides Property LogType() As Tools.Logging.enLogType
            Get
                Return oType
            End Get
            Set(value As Tools.Logging.enLogType)
                oType = value
            End Set
        End Property

        ''' <summary>
        ''' identifier information of the log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Identifier", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides Property Identifier() As String
            Get
                Return strID
            End Get
            Set(value As String)
                strID = value
            End Set
        End Property

        ''' <summary>
        ''' message of this log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Message", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides Property Message() As String
            Get
                Return strMessage
            End Get
            Set(value As String)
                strMessage = value
            End Set
        End Property

        ''' <summary>
        ''' further details of this log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Details", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides Property Details() As String
            Get
                Return strDetails
            End Get
            Set(value As String)
                strDetails = value
            End Set
        End Property

        ''' <summary>
        ''' environment information of this log
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Environment", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides Property Environment() As String
            Get
                Return strEnvironment
            End Get
            Set(value As String)
                strEnvironment = value
            End Set
        End Property

        ''' <summary>
        ''' log as object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("L_Object", GetType(String), "", False, enTableNames.Log, False)>
        Public Overrides ReadOnly Property ObjectString() As String
            Get
                ' Returns "" rather than Nothing when no object is held, so callers always get a
                ' string.
                If Not obj Is Nothing Then
                    Return obj.ToString
                End If
                Return ""
            End Get
        End Property

#End Region

#Region "Private Funtions"

        ''' <summary>
        ''' Flattens an exception and all its inner exceptions, outermost first. One inner exception
        ''' gives six lines (type, message and stack trace for each), each ended by CR LF.
        ''' </summary>
        Private Function getExceptionString(oExcept As System.Exception) As String
            Dim str As String = ""

            ' A Nothing argument returns an empty string.
            While Not (oExcept Is Nothing)
                str += (oExcept.GetType().FullName & Chr(13)) & Chr(10)
                str += (oExcept.Message & Chr(13)) & Chr(10)
                ' StackTrace is Nothing for an exception that was never thrown; the concatenation
                ' then adds just an empty line.
                str += (oExcept.StackTrace & Chr(13)) & Chr(10)

                ' Only InnerException is followed, so for an AggregateException only its first
                ' inner exception appears.
                oExcept = oExcept.InnerException
            End While

            Return str
        End Function

#End Region


    End Class

End Namespace
