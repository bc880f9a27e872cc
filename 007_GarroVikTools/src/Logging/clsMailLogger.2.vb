' Sends each log entry as an email. doLog keeps the entry in oLog and then takes one of two paths.
' When UseStandardMailMode is set, it sends the entry at once through System.Net.Mail. Otherwise
' it hands the entry to a new background thread, which sends it through Utilities.clsSimpleMail
' and can attach a screenshot file. Server, From, Recipient and the credentials must be set
' through a constructor or the properties before entries arrive, because both paths read them at
' send time. getLogs returns a new empty list.
Imports System.Net.Mail

Namespace Logging

Public Class clsMailLogger
	Inherits clsAbstractLogger

	Private oLog As ILog
	''' <summary>
	''' Only ThreadHandler reads this; it adds the attachment when this is True and ScreenshotPath
	''' is not empty.
	''' </summary>
	Private _blnEmailIncludeScreenshot As Boolean
	Private _strScreenshotFullPath As String

	Public Sub New()
		MyBase.New()
	End Sub

    Public Sub New(ByVal strServer As String, ByVal strFrom As String)
		MyBase.New()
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

	''' <summary>
	''' Field initializers run right after MyBase.New and before the rest of each constructor, so
	''' these defaults do not overwrite the values assigned in New.
	''' </summary>
	Private colRecipients As New System.Collections.Specialized.StringCollection
	Private strRecipient As String = ""
	Private strFrom As String = ""
	Private strServer As String = ""
	''' <summary>
	''' Only doLogNormal passes this port to its client; the background path sets just Server and
	''' the credentials.
	''' </summary>
	Private _intPort As Integer = 25
	Private _strUserName As String = ""
	Private _strUserPassword As String = ""


    Public Property Server() As String
        Get
            Return Me.strServer
        End Get
        Set(ByVal value As String)
            Me.strServer = value
        End Set
    End Property

    Public Property From() As String
        Get
            Return Me.strFrom
        End Get

        Set(value As String)
            Me.strFrom = value
        End Set

    End Property


    Public Property Recipient() As String
        Get
            Return Me.strRecipient
        End Get
        Set(ByVal value As String)
            Me.strRecipient = value
        End Set
    End Property

    Public Property AuthUser() As String
        Get
            Return Me._strUserName
        End Get
        Set(ByVal value As String)
            Me._strUserName = value
        End Set
    End Property

    Public Property AuthPassword() As String
        Get
            Return Me._strUserPassword
        End Get
        Set(ByVal value As String)
            Me._strUserPassword = value
        End Set
    End Property

    Public Property Port() As Integer
        Get
            Return Me._intPort
        End Get
        Set(ByVal value As Integer)
            Me._intPort = value
        End Set
    End Property

    Public Property EmailScreenshot() As Boolean
        Get
            Return Me._blnEmailIncludeScreenshot
        End Get
        Set(ByVal value As Boolean)
            Me._blnEmailIncludeScreenshot = value
        End Set
    End Property


    Public Property ScreenshotPath() As String
        Get
            Return Me._strScreenshotFullPath
        End Get
        Set(ByVal value As String)
            Me._strScreenshotFullPath = value
        End Set
    End Property

	''' <summary>
	''' This synchronous path blocks the caller until the SMTP server accepts the message, and
	''' exceptions from address parsing or Send are not caught here. Recipient may hold several
	''' comma-separated addresses, since MailAddressCollection.Add parses them; an empty Recipient
	''' makes Add throw.
	''' </summary>
	Protected Sub doLogNormal(ByVal log As ILog)

		Using mail As New MailMessage
		mail.From = New MailAddress(strFrom)
		mail.To.Add(Recipient)
		mail.Subject = String.Format("Log Notification - {0},  Type:{1} Status:{2}", log.Application, log.LogType.ToString(), log.Status.ToString())
		mail.Body = log.ToString()

		Using sClient As New SmtpClient(strServer, Port)
		Dim cred As New System.Net.NetworkCredential(AuthUser, AuthPassword)

		sClient.UseDefaultCredentials = False
		sClient.Credentials = cred

		sClient.Send(mail)
		End Using
		End Using

	End Sub


	Private _bUseStandardEmailMode As Boolean = False
	Public Property UseStandardMailMode() As Boolean
		Get
			Return Me._bUseStandardEmailMode
		End Get
		Set(ByVal value As Boolean)
			Me._bUseStandardEmailMode = value
		End Set
	End Property

	Protected Overrides Sub doLog(Of T As clsGeneralLog)(ByVal log As T)

		' The latest entry is also kept in this field; ThreadHandler receives its own entry on Start.
		oLog = log


        ' Returning early means no thread is started, so the caller waits for the send and sees
        ' its errors.
        If UseStandardMailMode Then
            doLogNormal(log)
            Exit Sub
        End If

        ' Each entry gets a new thread. As a background thread it does not keep the process alive,
        ' so a mail still being sent can be cut off when the application exits.
        Dim oThread As New Threading.Thread(AddressOf ThreadHandler)
        oThread.IsBackground = True

        oThread.Name = "SendLoggingMail"
        ' The entry travels as the Start argument, so each thread works on its own entry even
        ' after a later call replaces the oLog field.
        oThread.Start(log)

    End Sub


    Private Sub ThreadHandler(ByVal entry As Object)

        ' This local hides the oLog field, so the thread never reads the shared field.
        Dim oLog As ILog = DirectCast(entry, ILog)

        Dim mailSender As New Utilities.clsSimpleMail.SMTPClient
        mailSender.Server = Me.Server
        mailSender.AuthUser = Me.AuthUser
        mailSender.AuthPassword = Me.AuthPassword

        Dim mail As New Utilities.clsSimpleMail.SMTPMailMessage

        With mail

            .From = Me.From
            .To = Me.Recipient
            .Subject = String.Format("Log Notification - {0},  Type:{1} Status:{2}", oLog.Application, oLog.LogType.ToString(), oLog.Status.ToString())
            .Body = oLog.ToString()
            If EmailScreenshot AndAlso ScreenshotPath <> "" Then
                .AttachmentPath = ScreenshotPath
            End If

        End With

        ' Send failures are swallowed here; the entry is neither retried nor reported elsewhere.
        Try

            mailSender.sendMail(mail)

        Catch ex As Exception

        End Try


    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        Return New Collections.Generic.List(Of clsGeneralLog)
    End Function

    Public Overrides Sub Dispose()
        '' Nothing to dispose here
    End Sub

End Class

End Namespace
