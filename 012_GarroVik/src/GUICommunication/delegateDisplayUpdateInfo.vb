' Callback signature that hands one clsDisplayUpdateInfo to its handler.
Namespace GUICommunication
    Public Delegate Sub delegateDisplayUpdateInfo(oDisplayUpdateInfo As clsDisplayUpdateInfo)
End Namespace
