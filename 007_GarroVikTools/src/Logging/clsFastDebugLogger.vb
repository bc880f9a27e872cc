' Keeps one shared, lazily created instance that writes quick diagnostic logs to a file logger or
' an XML logger in the startup path. Static callers go through doFastLogging, which builds a
' clsGeneralLog and hands it to the instance's logLog. Each logLog overload uses the XML logger
' when bXMLLogger is set and the file logger otherwise, and swallows any exception so logging
' failures never reach the caller.
#Region " IMPORTS "
Imports Garrovik.Tools.Logging
Imports Garrovik.Tools.Utilities
Imports System.Runtime.CompilerServices
#End Region

Namespace Logging

Public Class clsFastDebugLogger

#Region " MEMBER VARIABLES "
	Private Shared oLogConfig As clsLoggerConfig
	Private Shared oXMLLogger As clsXMLLogger
	Private Shared oFileLogger As clsFileLogger
	Private Shared oFastDebugLogger As clsFastDebugLogger = Nothing
	Private Shared ReadOnly padlock0 As New Object
	Private Shared bXMLLogger As Boolean = False
	Private Shared bEnableLogging As Boolean = False
#End Region
	
#Region " CONSTRUCTORS "
	Private Sub New()
		' Creating the instance is what creates the shared target loggers, so they are unset until
		' getInstance has run once.
		initLog()
	End Sub
	
	<MethodImpl(MethodImplOptions.Synchronized)> _
	Public Shared Function getInstance() As clsFastDebugLogger
		' The lock makes the null check and the creation atomic, so concurrent first calls produce
		' a single instance.
		SyncLock padlock0
			If oFastDebugLogger Is Nothing Then
				oFastDebugLogger = new clsFastDebugLogger()
			End If
			Return oFastDebugLogger
		End SyncLock
	End Function
#End Region
	
#Region " FUNCTIONS "
	Public Shared Property EnableLogging() As Boolean
		Get
			Return bEnableLogging
		End Get
		Set(value As Boolean)
			bEnableLogging = value
		End Set
	End Property
	
	Public Sub initLog()
		' Both target loggers are shared fields; calling initLog again replaces them for every
		' caller.
		oXMLLogger = new clsXMLLogger(clsSysInfo.getStartupPath(True) & "fast_errorlog.xml")
		oFileLogger = new clsFileLogger(clsSysInfo.getStartupPath(True) & "fast_errorlog.log")
	End Sub
	
	Public Shared Sub doFastLoggingDebugMode(message As String, details As String, _
	                                         Optional app As String = "CT", Optional type As enLogType = enLogType.INFORMATION, _
	                                         Optional status As enLogStatus = enLogStatus.SUCCESS)
		' Logs only while the shared EnableLogging switch is on; otherwise the call does nothing.
		If EnableLogging Then
			doFastLogging(message, details, app, type, status)
		End If
	End Sub
	
	Public Shared Sub doFastLogging(message As String, details As String, _
	                                Optional app As String = "CT", Optional type As enLogType = enLogType.INFORMATION, _
	                                Optional status As enLogStatus = enLogStatus.SUCCESS)
		Dim oLog As clsGeneralLog
		Dim instance As clsFastDebugLogger = getInstance()
		oLog = New clsGeneralLog()
		oLog.init(app, type, status, message, details, False)
		instance.logLog( oLog )
	End Sub
	
	Public Sub logLog(oLog As clsGeneralLog)
		' Only this overload assigns the time/status/type/app/message/details format; the other
		' overloads assign no formatter here.
		oLog.Formatter = getFormatter()
		Try
			If bXMLLogger Then
				oXMLLogger.Log(oLog)
			Else
				oFileLogger.Log(oLog)
			End If
		Catch ex as Exception
			'do nothing
		End Try
	End Sub
	
	Public Sub logLog(ex As Exception, _
	                  Optional oType As enLogType = enLogType.ERROR, _
	                  Optional oStatus As enLogStatus = enLogStatus.FAILURE)
		' Builds the log from the exception itself with the given type and status, which default
		' to ERROR and FAILURE.
		Dim oLog As New clsGeneralLog()
		oLog.init(ex, oType, oStatus, True)
		try
			If bXMLLogger Then
				oXMLLogger.Log(oLog)
			Else
				oFileLogger.Log(oLog)
			End If
		Catch exp as Exception
			'do nothing
		End Try
	End Sub
	
	Public Sub logLog(type As enLogType, _
				 status As enLogStatus, message As String, ex As Exception)
		
		Dim oLog As New clsGeneralLog()
		oLog.init(type, status, message, ex, True)
		try
			If bXMLLogger Then
				oXMLLogger.Log(oLog)
			Else
				oFileLogger.Log(oLog)
			End If
		Catch exp as Exception
			'do nothing
		End Try
	End Sub
	
	Public Sub logLog(type As enLogType, _
				 status As enLogStatus, message As String, details As String)
		
		Dim oLog As New clsGeneralLog()
		oLog.init(type, status, message, details, True)
		try
			If bXMLLogger Then
				oXMLLogger.Log(oLog)
			Else
				oFileLogger.Log(oLog)
			End If
		Catch exp as Exception
			'do nothing
		End Try
	End Sub
	
	Private Function getFormatter() As clsFormatter
		Dim oFormatter As New clsFormatter()
		oFormatter.FormatString = "{time}: {status} {type} {app} {message} {details}"
		Return oFormatter
	End Function
#End Region

End Class

End Namespace
