' Sends each log entry as an email whose subject holds the entry's application, type and status
' and whose body is the entry text. doLog picks the path: with UseStandardMailMode it sends
' synchronously through System.Net.Mail on the caller's thread, otherwise a background thread
' sends through clsSimpleMail with an optional screenshot attachment. Server, From, Recipient and
' the credentials are read at send time, so changes apply to later entries.
Imports System.Net
Imports System.Net.Mail
Imports System.Threading
Imports Garrovik.Tools.Utilities


Namespace Logging
Public Class clsMailLogger
  Inherits clsAbstractLogger

  Private _blnEmailIncludeScreenshot As Boolean
  Private _strScreenshotFullPath As String

  Private _bUseStandardEmailMode As Boolean = False

  Public Sub New()
  End Sub

  Private colRecipients As New Specialized.StringCollection
  Private strRecipient As String = ""

  Dim strFrom As String = ""

  Dim strServer As String = ""
  ''' <summary>
  ''' Default SMTP port; only the synchronous path passes it on.
  ''' </summary>
  Dim _intPort As Integer = 25

  Dim _strUserName As String = ""
  Dim _strUserPassword As String = ""

  Public Sub New(ByVal strServer As String, ByVal strFrom As String)
    Me.strFrom = strFrom
    Me.strServer = strServer
  End Sub

  Public Sub New(ByVal strServer As String, ByVal strFrom As String, ByVal loglevel As enLogType)
    Me.New(strServer, strFrom)
    Me.LoggingLevel = loglevel
  End Sub

  Public Sub New(ByVal strServer As String, ByVal strFrom As String, ByVal loglevel As enLogType, ByVal bStrict As Boolean)
    Me.New(strServer, strFrom, loglevel)
    Me.StrictLevel = bStrict
  End Sub

  Public Sub New(ByVal strServer As String, ByVal strFrom As String, ByVal strRecipient As String)
    Me.New(strServer, strFrom)
    Me.Recipient = strRecipient
  End Sub

  Public Property Server() As String
    Get
      Return strServer
    End Get
    Set(ByVal value As String)
      strServer = value
    End Set
  End Property

  Public Property From() As String
    Get
      Return strFrom
    End Get
    Set(ByVal value As String)
      strFrom = value
    End Set
  End Property

  Public Property Recipient() As String
    Get
      Return strRecipient
    End Get
    Set(ByVal value As String)
      strRecipient = value
    End Set
  End Property

  Public Property AuthUser() As String
    Get
      Return _strUserName
    End Get
    Set(ByVal value As String)
      _strUserName = value
    End Set
  End Property

  Public Property AuthPassword() As String
    Get
      Return _strUserPassword
    End Get
    Set(ByVal value As String)
      _strUserPassword = value
    End Set
  End Property

  Public Property Port() As Integer
    Get
      Return _intPort
    End Get
    Set(ByVal value As Integer)
      _intPort = value
    End Set
  End Property

  Public Property EmailScreenshot() As Boolean
    Get
      Return _blnEmailIncludeScreenshot
    End Get
    Set(ByVal value As Boolean)
      _blnEmailIncludeScreenshot = value
    End Set
  End Property

  Public Property ScreenshotPath() As String
    Get
      Return _strScreenshotFullPath
    End Get
    Set(ByVal value As String)
      _strScreenshotFullPath = value
    End Set
  End Property

  ''' <summary>
  ''' Exceptions from address parsing or sending propagate to the caller here, unlike the threaded
  ''' path.
  ''' </summary>
  Protected Sub doLogNormal(ByVal log As ILog)
    Using msg As New MailMessage
    msg.From = New MailAddress(strFrom)
    ' MailAddressCollection.Add accepts a comma-separated list, so Recipient may name several
    ' addresses.
    msg.To.Add(Recipient)
    msg.Subject = String.Format("Log Notification - {0},  Type:{1} Status:{2}", log.Application, log.LogType.ToString, log.Status.ToString)
    msg.Body = log.ToString

    Using client As New SmtpClient(strServer, Port)
    ' Credentials are always attached, built from AuthUser and AuthPassword even when those are
    ' empty strings.
    Dim cred As New NetworkCredential(AuthUser, AuthPassword)
    ' Must come before Credentials: setting UseDefaultCredentials afterwards would replace the
    ' credentials just assigned.
    client.UseDefaultCredentials = False
    client.Credentials = cred
    client.Send(msg)
    End Using
    End Using
  End Sub

  Public Property UseStandardMailMode() As Boolean
    Get
      Return _bUseStandardEmailMode
    End Get
    Set(ByVal value As Boolean)
      _bUseStandardEmailMode = value
    End Set
  End Property

  Protected Overrides Sub doLog(Of T As ILog)(ByVal log As T)
    If UseStandardMailMode Then
      doLogNormal(log)
    Else
      Dim oThread As New Thread(New ParameterizedThreadStart(AddressOf Me.ThreadHandler))
      ' A background thread does not keep the process alive, so a mail still being sent when the
      ' application exits may be lost.
      oThread.IsBackground = True
      oThread.Name = "SendLoggingMail"
      oThread.Start(log)
    End If


  End Sub

  Private Sub ThreadHandler(ByVal entry As Object)
    ' Throws InvalidCastException if the object does not implement ILog; doLog starts the thread
    ' with the logged entry, which does.
    Dim oLog As ILog = DirectCast(entry, ILog)

    Dim client As New clsSimpleMail.SMTPClient

    client.Server = Server
    client.AuthUser = AuthUser
    client.AuthPassword = AuthPassword


    Dim msg As New clsSimpleMail.SMTPMailMessage

    With msg
      .From = From
      .To = Recipient
      .Subject = String.Format("Log Notification - {0},  Type:{1} Status:{2}", oLog.Application, oLog.LogType.ToString, oLog.Status.ToString)
      .Body = oLog.ToString

      ' The attachment is set only when EmailScreenshot is on and ScreenshotPath is non-empty; a
      ' Nothing path compares equal to the empty string in Visual Basic, so it is skipped too.
      If EmailScreenshot Then

        If ScreenshotPath <> "" Then
          .AttachmentPath = ScreenshotPath
        End If

      End If

    End With


    ' Any send failure is caught and discarded, since an exception left unhandled on this thread
    ' would end the process.
    Try
      client.sendMail(msg)
    Catch ex As Exception
    End Try


  End Sub

  Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
    Return New Generic.List(Of clsGeneralLog)
  End Function

  Public Overrides Sub Dispose()

  End Sub

End Class
End Namespace
