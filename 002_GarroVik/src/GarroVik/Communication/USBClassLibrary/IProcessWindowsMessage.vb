' Lets an implementer receive a Windows Forms message with its parameters and mark it handled by
' reference.
Imports System.Windows.Forms

Namespace GarroVik.Communication.USBClassLibrary

  Public Interface IProcessWindowsMessage
    Sub ProcessWindowsMessage(ByVal m As Message, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean)
  End Interface

End Namespace
