' Sends one log to a list of child loggers, passing it only to those whose IsLoggable accepts its
' log type, and merges what the children have stored when logs are read back. doLog, getLogs and
' Dispose walk the same oLoggerList in list order, and the LoggerList property exposes that list
' and can replace it.
Namespace Logging

Public Class clsChainLogger
	Inherits clsAbstractLogger
	
#Region " MEMBER VARIABLES "	
	''' <summary>
	''' Children in the order they are tried; the ParamArray constructors append to it.
	''' </summary>
	Private oLoggerList As New List(Of clsAbstractLogger)
#End Region

#Region " CONSTRUCTORS "
	'' <summary>
	'' Create ChainLogger with LogLevel and StrictLevel
	'' </summary>
    Public Sub New( loglevel As enLogType, bStrict As Boolean )
		MyBase.LoggingLevel = loglevel
		MyBase.StrictLevel = bStrict
    End Sub
	
	'' <summary>
	'' Create ChainLogger of ILoggers with LogLevel INFORMATION and STRICT_FALSE
	'' </summary>
	Public Sub New(ParamArray oLoggerList() As clsAbstractLogger)
		' Only this constructor fills the list; the level and strict flag are left to the base
		' class here.
		me.oLoggerList.AddRange( oLoggerList )
	End Sub
	
	'' <summary>
	'' Create ChainLogger of ILoggers with LogLevel and StrictLevel
	'' </summary>
	Public Sub New( loglevel As enLogType, bStrict As Boolean, _
	                ParamArray oLoggers() As clsAbstractLogger)
		Me.New(oLoggers)
		MyBase.LoggingLevel = loglevel
		MyBase.StrictLevel = bStrict
	End Sub
#End Region

#Region " PROPERTIES "
	Public Property LoggerList() As List(Of clsAbstractLogger)
		Get
			Return oLoggerList
		End Get
        Set(value As List(Of clsAbstractLogger))
			oLoggerList = value
		End Set
	End Property
#End Region
	
#Region " FUNCTIONS "
	Protected Overrides Sub doLog(Of T As ILog)(log As T)
		Dim bLogged As Boolean = True
		' A failing child does not stop the loop: later children still get the log, and the
		' failure is reported once afterwards as a clsGeneralLogException.
		For Each oLogger As ILogger In oLoggerList
			If TypeOf oLogger Is clsAbstractLogger AndAlso Not DirectCast(oLogger, clsAbstractLogger).IsLoggable(log.LogType) Then
				Continue For
			End If
			Try
				oLogger.doLog(log)
			Catch
				bLogged = False
			End Try
		Next
		If Not bLogged Then
			Throw New clsGeneralLogException( "Log not handled.", log )
		End If
	End Sub
	
	Public Overrides Function getLogs() As List(Of clsGeneralLog)
		Dim arrLogs As List(Of clsGeneralLog)
		Dim allLogs As New List(Of clsGeneralLog)
        For Each oLogger As ILogger In oLoggerList
			arrLogs = oLogger.getLogs()
			If (arrLogs IsNot Nothing) Then
				allLogs.AddRange(arrLogs)
			End If
		Next
		Return allLogs
	End Function
	
	Public Overrides Sub Dispose()
		For Each oLogger As ILogger In oLoggerList
			oLogger.Dispose()
		Next
	End Sub
#End Region

End Class

End Namespace
