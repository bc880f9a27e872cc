' Declares two delegate types for the CommHigh namespace: one receives a list of
' SConnectedDeviceInfo entries for CB info updates, and one takes no arguments for continuous CB
' callbacks.
Imports System.Windows.Forms
Imports Garrovik.Communication

Namespace CommHigh


#Region "Interface implementation: Global Events"

   Public Delegate Sub delegateCBInfoUpdate(ByVal lstCBInfo As List(Of SConnectedDeviceInfo))
#End Region


#Region "Interface definition: Events"

#End Region


#Region "Interface implementation: Special Events"
   Public Delegate Sub delegateContinuousCBCallbackDelegate()
#End Region

End Namespace
