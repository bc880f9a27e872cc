Namespace GarroVik.Communication
''' <summary>
''' Delegate Function Creating the Devices lstCBInfo, shall be added to the ControlBoxFind properties
''' </summary>
''' <param name="lstCBInfo">List with the information about the founded devices</param>
''' <remarks></remarks>
Public Delegate Sub delegateCBInfoUpdate(ByVal lstCBInfo As List(Of SConnectedDeviceInfo))
End Namespace
