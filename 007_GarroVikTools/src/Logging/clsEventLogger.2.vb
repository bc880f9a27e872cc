' Writes logs to the Windows event log under a source set by Name, and reads entries from that
' source back as clsGeneralLog objects. When writing, the log type and status are folded into a
' single EventLogEntryType, and reading expands it back into a type/status pair, so a round trip
' does not always return the original values. The EventLog instance is created by the
' parameterless constructor, which every other constructor chains to before it sets Name. Dispose
' releases that instance.
Namespace Logging
Public Class clsEventLogger
    Inherits clsAbstractLogger

    Private oEventLog As EventLog
    Private _strName As String

    Public Sub New()
        ' Created before Name is assigned, so the Name setter finds an EventLog to copy the source
        ' into.
        oEventLog = New EventLog()
    End Sub

    ''' <summary>
    ''' Sets the name through the Name property setter, which also assigns oEventLog.Source.
    ''' </summary>
    Public Sub New(strName As String)
        Me.New()
        Me.Name = strName
    End Sub

    Public Sub New(strName As String, loglevel As enLogType)
        Me.New(strName)
        Me.LoggingLevel = loglevel
    End Sub

    Public Sub New(name As String, loglevel As enLogType, bStrict As Boolean)
        Me.New(name, loglevel)
        Me.StrictLevel = bStrict
    End Sub

    Public Property Name() As String
        Get
            Return Me._strName
        End Get
        Set(ByVal value As String)
            Me._strName = value
            If oEventLog IsNot Nothing Then
                oEventLog.Source = Me._strName
            End If
        End Set
    End Property


    Protected Overrides Sub doLog(Of T As ILog)(log As T)
        ' ERROR and WARNING map directly. For any other type the status decides: SUCCESS becomes
        ' SuccessAudit, FAILURE becomes FailureAudit, and anything else becomes Information. For
        ' example, a DEBUG log with status FAILURE is written as FailureAudit.
        Dim oType As EventLogEntryType = EventLogEntryType.Information
        If log.LogType = enLogType.ERROR Then
            oType = EventLogEntryType.Error
        ElseIf log.LogType = enLogType.WARNING Then
            oType = EventLogEntryType.Warning
        Else
            If log.Status = enLogStatus.SUCCESS Then
                oType = EventLogEntryType.SuccessAudit
            ElseIf log.Status = enLogStatus.FAILURE Then
                oType = EventLogEntryType.FailureAudit
            Else
                oType = EventLogEntryType.Information
            End If
        End If
        ' Message and details are joined into one entry text with a blank line between them (two
        ' CR/LF pairs).
        oEventLog.WriteEntry(log.Message & vbCr & vbLf & vbCr & vbLf & log.Details, oType)
    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        Dim oRet As New List(Of clsGeneralLog)
        For Each oLog As EventLogEntry In oEventLog.Entries
            ' Only entries whose source equals Name are returned; when Name is Nothing, no entry
            ' matches.
            If oLog.Source.Equals(Me._strName) Then

                ' Message takes the whole entry text, so any details written by doLog come back as
                ' part of it.
                Dim oNewLog As New clsGeneralLog() With {.Message = oLog.Message, _
                                                         .Application = oLog.Source, _
                                                         .LogTime = oLog.TimeGenerated}
                ' Reverse mapping: audit entries return as DEBUG, so an INFORMATION log written
                ' with status SUCCESS reads back as DEBUG/SUCCESS. Information and Warning entries
                ' get status OTHER.
                Select Case oLog.EntryType
                    Case EventLogEntryType.Error
                        oNewLog.LogType = enLogType.ERROR
                        oNewLog.Status = enLogStatus.FAILURE
                    Case EventLogEntryType.FailureAudit
                        oNewLog.LogType = enLogType.DEBUG
                        oNewLog.Status = enLogStatus.FAILURE
                    Case EventLogEntryType.Information
                        oNewLog.LogType = enLogType.INFORMATION
                        oNewLog.Status = enLogStatus.OTHER
                    Case EventLogEntryType.SuccessAudit
                        oNewLog.LogType = enLogType.DEBUG
                        oNewLog.Status = enLogStatus.SUCCESS
                    Case EventLogEntryType.Warning
                        oNewLog.LogType = enLogType.WARNING
                        oNewLog.Status = enLogStatus.OTHER
                End Select
                ' Details are rebuilt from the entry's machine and user names, not from the
                ' details originally logged.
                oNewLog.Details = String.Format("Machine: {0}; User: {1};", oLog.MachineName, oLog.UserName)

                oRet.Add(oNewLog)
            End If
        Next
        Return oRet
    End Function

    Public Overrides Sub Dispose()
        If oEventLog IsNot Nothing Then
            oEventLog.Dispose()
        End If
    End Sub

End Class
End Namespace
