' Provides a hidden form that is reparented under the message-only parent as soon as its handle
' exists. It receives window messages without showing on screen, and passes each message to an
' optional handler before default processing.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Namespace GarroVik.Communication.Utilities
Public Class MessageWindow
    Inherits Form


    Private oWindowsMessageHandler As USBClassLibrary.IProcessWindowsMessage

    <DllImport("user32.dll")> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    Public Sub New()
        MyBase.new()
        ' Reading Handle forces the handle to be created now. That runs OnHandleCreated, and with
        ' it the message-only switch, during construction.
        MyBase.Handle.[GetType]()
    End Sub

    Public Sub New(ByVal oWindowsMessageHander As USBClassLibrary.IProcessWindowsMessage)
        MyBase.new()
        MyBase.Handle.[GetType]()
        Me.oWindowsMessageHandler = oWindowsMessageHander

        MyBase.Size = New Size(1, 1)

        MyBase.Location = New Point(-10000, -10000)
        MyBase.Visible = False
        Me.ShowInTaskbar = False
    End Sub


    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        ChangeToMessageOnlyWindow()
    End Sub

    Private Sub ChangeToMessageOnlyWindow()
        Const HWND_MESSAGE As Integer = -3

        SetParent(MyBase.Handle, New IntPtr(HWND_MESSAGE))
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim bHandled As Boolean = False

        If Not oWindowsMessageHandler Is Nothing Then
            ' The handler sees every message first; the base WndProc then runs regardless.
            oWindowsMessageHandler.ProcessWindowsMessage(m, m.Msg, m.WParam, m.LParam, bHandled)
        End If

        'IMPORTANT -> Important otherwise programm hangs !
        MyBase.WndProc(m)
    End Sub
End Class
End Namespace
