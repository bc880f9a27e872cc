' Writes logs to a Windows event log under the source named by Name, and reads back the entries
' with that source. It translates between log type and status and EventLogEntryType in both
' directions. The translation is lossy: audit entries come back as DEBUG, and the details read
' back are machine and user rather than the original text.
Namespace Logging

Public Class clsEventLogger
	Inherits clsAbstractLogger

#Region " MEMBER VARIABLES "	
	Private oEventLog As New EventLog()
	Private _strName As String
#End Region

#Region " CONSTRUCTORS "
	Public Sub New()
	End Sub
	
	Public Sub new( strName As String )
		me.New()
		me.Name = strName
	End Sub
	
	Public Sub New( strName As String, loglevel As enLogType )
		me.New(strName)
		MyBase.LoggingLevel = loglevel
	End Sub
	
	Public Sub New( name As String, loglevel As enLogType, bStrict As Boolean )
		me.New(name, loglevel)
		MyBase.StrictLevel = bStrict
    End Sub
#End Region

#Region " PROPERTIES "
	Public Property Name() As String
		Get
			Return _strName
		End Get
		Set(value As String)
			' Setting Name also sets the EventLog source, so entries written afterwards carry this
			' name as their source.
			_strName = value
			If oEventLog IsNot Nothing Then
				oEventLog.Source = _strName
			End If
		End Set
	End Property
#End Region
	
#Region " FUNCTIONS "
	Protected Overrides Sub doLog(Of T As ILog)(log As T)
		Dim et As EventLogEntryType = EventLogEntryType.Information
		' Type wins over status: an ERROR log with status SUCCESS is written as Error, and status
		' picks an audit type only for logs that are neither ERROR nor WARNING.
		If (log.LogType = enLogType.ERROR) Then
			et = EventLogEntryType.Error
		Elseif (log.LogType = enLogType.WARNING) Then
			et = EventLogEntryType.Warning
		Elseif (log.Status = enLogStatus.SUCCESS) Then
			et = EventLogEntryType.SuccessAudit
		Elseif (log.Status = enLogStatus.FAILURE) Then
			et = EventLogEntryType.FailureAudit
		Else 
			et = EventLogEntryType.Information
		End If
		
		' Message and details are joined with a blank line into a single entry text.
		oEventLog.WriteEntry(log.Message & vbCrLf & vbCrLf & log.Details, et)
	End Sub
	
    Public Overrides Function getLogs() As List(Of clsGeneralLog)
		Dim oEventLogEntry As EventLogEntry
		Dim oGeneralLog As clsGeneralLog
		Dim arrLogs As List(Of clsGeneralLog) = New List(Of clsGeneralLog)()
		For Each oEventLogEntry In oEventLog.Entries
			' Entries from other sources are skipped; if Name was never set, Equals against
			' Nothing is false, so no entry matches.
			If oEventLogEntry.Source.Equals(Me._strName) Then
				oGeneralLog = New clsGeneralLog()
				oGeneralLog.Message = oEventLogEntry.Message
				oGeneralLog.Application = oEventLogEntry.Source
				oGeneralLog.LogTime = oEventLogEntry.TimeGenerated
			
				Select Case oEventLogEntry.EntryType
					Case EventLogEntryType.Error
						oGeneralLog.LogType = enLogType.ERROR
						oGeneralLog.Status = enLogStatus.FAILURE
					' For example, an INFORMATION log with status FAILURE is written as
					' FailureAudit and read back as DEBUG with status FAILURE.
					Case EventLogEntryType.FailureAudit
						oGeneralLog.LogType = enLogType.DEBUG
						oGeneralLog.Status = enLogStatus.FAILURE
					Case EventLogEntryType.Information
						oGeneralLog.LogType = enLogType.INFORMATION
						oGeneralLog.Status = enLogStatus.OTHER
					Case EventLogEntryType.SuccessAudit
						oGeneralLog.LogType = enLogType.DEBUG
						oGeneralLog.Status = enLogStatus.SUCCESS
					Case EventLogEntryType.Warning
						oGeneralLog.LogType = enLogType.WARNING
						oGeneralLog.Status = enLogStatus.OTHER
				End Select
			
				oGeneralLog.Details = String.Format("Machine: {0}; User: {1};", oEventLogEntry.MachineName, oEventLogEntry.UserName)
				arrLogs.Add(oGeneralLog)
			End If
		Next
		Return arrLogs
	End Function
	
	Public Overrides Sub Dispose()
		If oEventLog IsNot Nothing Then
			oEventLog.Dispose()
		End If
	End Sub
#End Region

End Class

End Namespace
