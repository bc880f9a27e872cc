' Inserts each log into an IDB store given at construction or through setDBStore; with no store
' set, logs are dropped.
Namespace Logging

Public Class clsDBLogger
	Inherits clsAbstractLogger
	
#Region " MEMBER VARIABLES "	
	Dim _oDBStore As IDB
#End Region
	
#Region " CONSTRUCTORS "
	Public Sub New( oDBStore As IDB )
		me._oDBStore = oDBStore
	End Sub
#End Region
	
#Region " FUNCTIONS "
	Public Sub setDBStore( oDBStore As IDB )
		me._oDBStore = oDBStore
	End Sub
	
	Protected Overrides Sub doLog(Of T As ILog)(log As T)
		
		If _oDBStore IsNot Nothing Then
			_oDBStore.insert(Of ILog)(log)
		End If
	End Sub
	
	Public Overrides Function getLogs() As List(Of clsGeneralLog)
		' Returns Nothing rather than a list; the chain and composite loggers skip Nothing when
		' merging.
		Return Nothing
	End Function
	
	Public Overrides Sub Dispose()
		
	End Sub
#End Region

End Class


End Namespace
