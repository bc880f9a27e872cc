' Sends each log to every child logger in LoggerList, with no per-child level check, and ignores
' any exception a child throws. Reading merges each child's stored logs in list order, skipping
' children that return Nothing, and Dispose disposes every child.
Namespace Logging

Public Class clsCompositeLogger 
	' Composites are somethingelse than |ChainOfResponsibility|.
	' |CompositeLogger| logs everything in the list even the levels differ,
	' while |ChainOfResponsibility levels - see |clsChainLogger|.

	Inherits clsAbstractLogger
	
#Region " MEMBER VARIABLES "	
	Private oLoggerList As New List(Of clsAbstractLogger)
#End Region

#Region " CONSTRUCTORS "
	Public Sub New( oLoggerList As List(Of clsAbstractLogger) )
		' Stores the caller's list itself, not a copy, so later changes to that list change which
		' loggers receive logs.
		Me.LoggerList = oLoggerList
    End Sub
	
	Public Sub New( oLoggerList As List(Of clsAbstractLogger), _
					loglevel As enLogType )
		Me.new (oLoggerList)
		MyBase.LoggingLevel = loglevel
    End Sub	
	
	Public Sub New( oLoggerList As List(Of clsAbstractLogger), _
					loglevel As enLogType, _
					bStrict As Boolean )
		Me.new (oLoggerList, loglevel)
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
		For Each oLogger As ILogger In LoggerList
			Try
				' Unlike clsChainLogger, a child's failure is swallowed here, so the caller never
				' learns that a log was lost.
				oLogger.doLog(log)
			Catch ex As Exception
				'do nothing
			End Try
		Next	
	End Sub
	
	Public Overrides Function getLogs() As List(Of clsGeneralLog)
		Dim arrLogs As List(Of clsGeneralLog)
		Dim allLogs As New List(Of clsGeneralLog)
        For Each oLogger As ILogger In LoggerList
			arrLogs = oLogger.getLogs()
			If (arrLogs IsNot Nothing) Then
				allLogs.AddRange(arrLogs)
			End If
		Next
		Return allLogs
	End Function
	
	Public Overrides Sub Dispose()
		For Each oLogger As ILogger In LoggerList
			oLogger.Dispose()
		Next
	End Sub
#End Region

End Class

End Namespace
