' Writes each log as one console line and keeps nothing, so reading back always yields an empty
' list.
Namespace Logging

Public Class clsConsoleLogger
	Inherits clsAbstractLogger
	
#Region " CONSTRUCTORS "
	Public Sub New()
	End Sub
	
	Public Sub New( loglevel As enLogType )
		MyBase.LoggingLevel = loglevel
	End Sub
	
	Public Sub New( loglevel As enLogType, bStrict As Boolean )
		Me.New(loglevel)
		MyBase.StrictLevel = bStrict
    End Sub
#End Region
	
#Region " FUNCTIONS "
	Protected Overrides Sub doLog(Of T As ILog)(log As T)
		' The cast requires the log to be a clsGeneralLog; any other ILog type raises
		' InvalidCastException.
		Console.WriteLine(CType(CObj(log), clsGeneralLog).ToString())
	End Sub
	
	Public Overrides Function getLogs() As List(Of clsGeneralLog)
		Return New List(Of clsGeneralLog)()
	End Function
	
	Public Overrides Sub Dispose()
		'do nothing
	End Sub
#End Region

End Class

End Namespace
