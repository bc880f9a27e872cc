' Represents one log record and its text form. Every init overload resets the ID to -1, stamps the
' current time and stores the type, status, message and application. Each overload except the
' parameterless one can also capture environment text from
' clsUnhandledExceptionReport.getSysInfoString. Every overload finishes with setIdentifier, which
' records the application version. The constructor runs the parameterless init, so a fresh record
' starts with empty strings. Later init calls overwrite fields but leave Object and Formatter
' untouched. ToString renders through the Formatter, and GetXMLLogObject copies the record
' property by property.
Namespace Logging

Public Class clsGeneralLog
    Implements ILog

    ''' <summary>
    ''' intID stays -1 until a caller or a store assigns a real ID.
    ''' </summary>
    Private intID As Integer
    Private strApp As String
    Private oDate As DateTime

    Private oStatus As enLogStatus
    Private oType As enLogType

    Private strID As String
    Private strMessage As String
    Private strDetails As String
    Private strEnvironment As String
    Private oObject As Object
    Private oFormatter As clsFormatter

    Public Sub New()
        init()
    End Sub

    Public Overridable Sub init()
        ' Constructor defaults: the fixed application name, status OTHER, type INFORMATION, empty
        ' texts and no environment lookup.
        intID = -1
        strApp = "ConfigTool"

        oDate = DateTime.Now

        oStatus = enLogStatus.OTHER
        oType = enLogType.INFORMATION
        strMessage = String.Empty
        strDetails = String.Empty
        strEnvironment = String.Empty

        setIdentifier()
    End Sub

    ''' <summary>
    ''' Sets details to empty and status to OTHER; environment info is collected unless the caller
    ''' passes False.
    ''' </summary>
    Public Overridable Sub init(type As enLogType, message As String, Optional bAquireSysInfo As Boolean = True)
        intID = -1
        strApp = "ConfigTool"

        oDate = DateTime.Now

        oStatus = enLogStatus.OTHER
        oType = type
        strMessage = message
        strDetails = ""

        ' When the lookup is skipped, Environment keeps its previous value, which is empty on a
        ' freshly constructed record.
        If bAquireSysInfo Then
            strEnvironment = GarroVik.Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
        End If
        setIdentifier()
    End Sub

    Public Overridable Sub init(ByVal type As enLogType, ByVal status As enLogStatus,
                             ByVal message As String,
                             ByVal details As String,
                             Optional ByVal bAquireSysInfo As Boolean = True) Implements ILog.init
        intID = -1
        strApp = "ConfigTool"

        oDate = DateTime.Now

        oStatus = status
        oType = type
        strMessage = message
        strDetails = details
        If bAquireSysInfo Then
            strEnvironment = GarroVik.Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
        End If
        setIdentifier()
    End Sub

    Public Overridable Sub init(ByVal type As enLogType, ByVal status As enLogStatus,
                            ByVal message As String,
                             ByRef ex As Exception,
                             Optional ByVal bAquireSysInfo As Boolean = True) Implements ILog.init
        intID = -1
        strApp = "ConfigTool"

        oDate = DateTime.Now

        oStatus = status
        oType = type
        strMessage = message
        If bAquireSysInfo Then
            strEnvironment = GarroVik.Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
        End If

        ' Appends rather than assigns. On a fresh record the details are exactly the exception
        ' text, but a second exception init on the same record adds a second chain. ex is ByRef
        ' but never reassigned, because getExceptionString walks its own ByVal copy.
        strDetails += getExceptionString(ex)

        setIdentifier()
    End Sub

    Public Overridable Sub init(ByVal app As String, ByVal type As enLogType, ByVal status As enLogStatus,
                             ByVal message As String,
                             ByVal details As String,
                             Optional ByVal bAquireSysInfo As Boolean = True) Implements ILog.init
        intID = -1
        strApp = app

        oDate = DateTime.Now

        oStatus = status
        oType = type
        strMessage = message
        strDetails = details
        If bAquireSysInfo Then
            strEnvironment = GarroVik.Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
        End If
        setIdentifier()
    End Sub

    Public Overridable Sub init(ex As Exception, Optional oType As enLogType = enLogType.ERROR,
                             Optional oStatus As enLogStatus = enLogStatus.FAILURE,
                             Optional bAquireSysInfo As Boolean = True) Implements ILog.init
        intID = -1
        ' ex must not be Nothing, since Source and Message are read directly. The application name
        ' becomes the exception's source instead of the fixed default.
        strApp = ex.Source
        oDate = DateTime.Now

        Me.oStatus = oStatus
        Me.oType = oType
        strMessage = ex.Message
        If bAquireSysInfo Then
            strEnvironment = GarroVik.Tools.Logging.clsUnhandledExceptionReport.getSysInfoString(False)
        End If

        strDetails += getExceptionString(ex)

        setIdentifier()
    End Sub

    Private Sub setIdentifier()
        Dim strHelp As String = String.Format("{0} {1}", "App:", My.Application.Info.Version.ToString(4))
        strID = strHelp
    End Sub

    Public Overridable Property ID() As Integer Implements ILog.ID
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
        End Set
    End Property

    Public Overridable Property Application() As String Implements ILog.Application
        Get
            Return strApp
        End Get
        Set(ByVal value As String)
            strApp = value
        End Set
    End Property

    Public Overridable Property LogTime() As DateTime Implements ILog.LogTime
        Get
            Return oDate
        End Get
        Set(ByVal value As DateTime)
            oDate = value
        End Set
    End Property

    Public Overridable Property Status() As enLogStatus Implements ILog.Status
        Get
            Return oStatus
        End Get
        Set(ByVal value As enLogStatus)
            oStatus = value
        End Set
    End Property

    Public Overridable Property LogType() As enLogType Implements ILog.LogType
        Get
            Return oType
        End Get
        Set(ByVal value As enLogType)
            oType = value
        End Set
    End Property

    Public Overridable Property Identifier() As String Implements ILog.Identifier
        Get
            Return strID
        End Get
        Set(ByVal value As String)
            strID = value
        End Set
    End Property

    Public Overridable Property Message() As String Implements ILog.Message
        Get
            Return strMessage
        End Get
        Set(ByVal value As String)
            strMessage = value
        End Set
    End Property

    Public Overridable Property Details() As String Implements ILog.Details
        Get
            Return strDetails
        End Get
        Set(ByVal value As String)
            strDetails = value
        End Set
    End Property

    Public Overridable Property Environment() As String Implements ILog.Environment
        Get
            Return strEnvironment
        End Get
        Set(ByVal value As String)
            strEnvironment = value
        End Set
    End Property

    Public Overridable Property [Object]() As Object Implements ILog.Object
        Get
            Return oObject
        End Get
        Set(ByVal value As Object)
            oObject = value
        End Set
    End Property

    Public Overridable ReadOnly Property ObjectString() As String Implements ILog.ObjectString
        Get
            ' Returns an empty string when no object is attached, so formatters can use it without
            ' a null check.
            If oObject IsNot Nothing Then
                Return oObject.ToString
            End If
            Return ""
        End Get
    End Property

    Public Overridable Property Formatter() As clsFormatter Implements ILog.Formatter
        Get
            Return oFormatter
        End Get
        Set(ByVal value As clsFormatter)
            oFormatter = value
        End Set
    End Property

    Private Function getExceptionString(oExcept As Exception) As String
        Dim str As String = ""
        ' Walks from the outer exception through each InnerException, adding the type name,
        ' message and stack trace, each ending in CR/LF. An exception wrapping one inner exception
        ' yields six lines; Nothing yields an empty string.
        Do Until oExcept Is Nothing
            str += oExcept.GetType.FullName & vbCr & vbLf
            str += oExcept.Message & vbCr & vbLf
            str += oExcept.StackTrace & vbCr & vbLf
            oExcept = oExcept.InnerException
        Loop
        Return str
    End Function

    Public Overrides Function ToString() As String
        ' The default formatter is stored on the record, so later calls reuse it.
        If oFormatter Is Nothing Then
            oFormatter = New clsFormatter
        End If
        Return oFormatter.getFormatString(Me)
    End Function

    Protected Friend Function GetXMLLogObject() As clsGeneralLog
        ' The new record's constructor stamps its own time and identifier, which the assignments
        ' below overwrite. Formatter and Object are copied as references, so the copy shares those
        ' instances.
        Dim oRet As New clsGeneralLog

        oRet.ID = ID
        oRet.Formatter = Formatter
        oRet.Application = Application
        oRet.Details = Details
        oRet.Environment = Environment
        oRet.Identifier = Identifier
        oRet.LogTime = LogTime
        oRet.LogType = LogType
        oRet.Message = Message
        oRet.Object = [Object]
        oRet.Status = Status

        Return oRet
    End Function

    ''' <summary>
    ''' Private explicit implementation of the ILog member that forwards to the Protected Friend
    ''' method.
    ''' </summary>
    Private Function GetXMLLogObject1() As clsGeneralLog Implements ILog.GetXMLLogObject
        Return GetXMLLogObject()
    End Function

End Class

''' <summary>
''' Exception that can carry the log it relates to; the one-argument constructor leaves the log as
''' Nothing.
''' </summary>
Public Class clsGeneralLogException
    Inherits Exception

    Private log As ILog

    Public Sub New(strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(strMessage As String, log As ILog)
        MyBase.New(strMessage)
        Me.log = log
    End Sub

End Class
End Namespace
