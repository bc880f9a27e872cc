' Reads the live keyboard state through the Win32 GetKeyboardState call and reports whether a key
' is held down or whether a lock key is toggled on. Every shared member first calls Update, which
' refills the shared keyState buffer, then tests the single byte indexed by the key code. Each
' read replaces the buffer that all callers share.
Imports System.Runtime.InteropServices

Namespace Utilities
Public Class clsKeyStatesCheck

    Public Enum enKeyState

        NOT_PRESSED = 0
        PRESSED = 1

    End Enum

    Public Enum enLightState

        [Off] = 0
        [On] = 1

    End Enum

    Private Declare Function GetKeyboardState Lib "user32.dll" (ByVal keyState As Byte()) As Boolean
    Private Shared keyState As Byte()

    Public Sub New()

    End Sub

    Private Shared Sub Update()
        ' Byte(256) gives 257 elements, enough for the 256 bytes the API writes.
        keyState = New Byte(256) {}
        If Not GetKeyboardState(keyState) Then
            Throw New Exception("GetKeyBoardState error: " & Marshal.GetLastWin32Error())
        End If
    End Sub

    Public Shared Function getKeyState(ByVal oControlkey As System.Windows.Forms.Keys) As enKeyState
        Update()
        ' The Keys value is the array index, so it must stay at or below 256. A byte of &H80 or
        ' more (high bit set) means held: Keys.A reads keyState(65), and &H81 gives PRESSED.
        Dim keyStateResult As enKeyState = IIf(keyState(oControlkey) > &H7F, enKeyState.PRESSED, enKeyState.NOT_PRESSED)
        Return keyStateResult
    End Function

    Public Shared Function getLockState(ByVal oControlkey As System.Windows.Forms.Keys) As enLightState
        Update()
        ' Only the low bit, which marks the toggle, is tested, so a held lock key still reads On.
        Dim getKeyState As enLightState = IIf((keyState(oControlkey) And 1) = 1, enLightState.On, enLightState.Off)
        Return getKeyState
    End Function

    Public Shared ReadOnly Property ControlState() As enKeyState
        Get
            Update()
            ' The generic ControlKey and ShiftKey entries are read, so either the left or the
            ' right key counts.
            Dim getKeyState As enKeyState = IIf(keyState(Keys.ControlKey) > &H7F, enKeyState.PRESSED, enKeyState.NOT_PRESSED)
            Return getKeyState
        End Get
    End Property

    Public Shared ReadOnly Property ShiftState() As enKeyState
        Get
            Update()
            Dim getKeyState As enKeyState = IIf(keyState(Keys.ShiftKey) > &H7F, enKeyState.PRESSED, enKeyState.NOT_PRESSED)
            Return getKeyState
        End Get
    End Property

    Public Shared ReadOnly Property CapsLockState() As enLightState
        Get
            Update()
            ' The whole byte is compared with 1, so &H81 (toggled on and held) reads Off here,
            ' while getLockState reports On.
            Dim getKeyState As enLightState = IIf(keyState(Keys.CapsLock) = 1, enLightState.On, enLightState.Off)
            Return getKeyState
        End Get
    End Property

    Public Shared ReadOnly Property NumLockState() As enLightState
        Get
            Update()
            Dim getKeyState As enLightState = IIf(keyState(Keys.NumLock) = 1, enLightState.On, enLightState.Off)
            Return getKeyState
        End Get
    End Property

    Public Shared ReadOnly Property ScrollLockState() As enLightState
        Get
            Update()
            Dim getKeyState As enLightState = IIf(keyState(Keys.Scroll) = 1, enLightState.On, enLightState.Off)
            Return getKeyState
        End Get
    End Property

End Class
End Namespace
