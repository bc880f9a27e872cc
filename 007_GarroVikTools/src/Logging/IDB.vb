Namespace Logging

''' <summary>
''' A store that clsDBLogger writes entries to (the application's database store implements it).
''' </summary>
Public Interface IDB

    Function insert(Of T)(ByVal oDataObject As T) As Boolean

End Interface

End Namespace
