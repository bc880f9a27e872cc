' Discards every log and reports an empty list, for places that need a logger but should record
' nothing.
Namespace Logging

Public Class clsEmptyLogger
	Inherits clsAbstractLogger
	
#Region " CONSTRUCTORS "
	Public Sub New()
	End Sub
#End Region

#Region " FUNCTIONS "
	Protected Overrides Sub doLog(Of T As ILog)(log As T)
		'do nothing;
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
