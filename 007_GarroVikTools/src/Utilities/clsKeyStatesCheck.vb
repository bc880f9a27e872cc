' Reads the keyboard state of the calling thread through the GetKeyboardState API and turns the
' byte for one virtual key into a pressed or toggle value. Every public member first calls Update,
' which refills the shared buffer, so each answer reflects the state at the moment of the call.
' The Keys value passed in, or named by the property, is used as the index into that buffer.
#Region "References"
Imports System.Runtime.InteropServices
#End Region

Namespace Utilities

    ''' <summary>
    ''' Diese Klasse prüft den Status der konventionellen Steuerungstasten der Tastatur
    ''' </summary>
    ''' <remarks>
    ''' Es kann der Status der Control-, Umschalt-, Capslock-, Numlock- und Scrolllock-Taste
    ''' abgefragt werden
    ''' </remarks>
    Public Class clsKeyStatesCheck


#Region "Declarations"
        ''' <summary>
        ''' Enumeratoren
        ''' </summary>
        Public Enum enKeyState As Integer
            NOT_PRESSED = 0
            PRESSED = 1
        End Enum

        Public Enum enLightState As Integer
            [Off] = 0
            [On] = 1
        End Enum

        Private Declare Function GetKeyboardState Lib "user32.dll" (ByVal keyState As Byte()) As Boolean

#End Region


#Region "Konstruktor / Destruktor"
#End Region


#Region "Public Methods"
    Private Shared keyState As Byte()

    Private Shared Sub Update()
        ' The VB upper bound of 256 gives 257 bytes. The API fills the first 256, one byte per
        ' virtual-key code.
        keyState = New Byte(256) {}
        Dim fResult As Boolean = GetKeyboardState(keyState)

        ' A False return from the API is turned into an exception that carries the last Win32
        ' error code.
        If fResult <> True Then
            Throw New Exception("GetKeyBoardState error: " & Marshal.GetLastWin32Error())
        End If
        Return
    End Sub

    Public Shared Function getKeyState(ByVal oControlkey As System.Windows.Forms.Keys) As enKeyState
        Update()
        ' The high bit marks a key as down. Byte.MaxValue / 2 is 127.5, so bytes 128 to 255 read
        ' PRESSED, and bytes 0 to 127 read NOT_PRESSED. That includes 1, the value of a lock key
        ' that is toggled on but not held.
        Return (CType(IIf(keyState(CInt(oControlkey)) > Byte.MaxValue / 2, enKeyState.PRESSED, enKeyState.NOT_PRESSED), enKeyState))
    End Function

    Public Shared Function getLockState(ByVal oControlkey As System.Windows.Forms.Keys) As enLightState
        Update()
        ' Only the low bit, the toggle state, is tested. A lock key that is toggled and held at
        ' the same moment (129) reads On.
        Return (CType(IIf((keyState(CInt(oControlkey)) And CByte(1)) = CByte(1), enLightState.On, enLightState.Off), enLightState))
    End Function

#End Region


#Region "Properties"
    Public Shared ReadOnly Property ControlState() As enKeyState
        Get
            Update()
            Return (CType(IIf(keyState(CInt(Keys.ControlKey)) > Byte.MaxValue / 2, enKeyState.PRESSED, enKeyState.NOT_PRESSED), enKeyState))
        End Get
    End Property

    Public Shared ReadOnly Property ShiftState() As enKeyState
        Get
            Update()
            Return (CType(IIf(keyState(CInt(Keys.ShiftKey)) > Byte.MaxValue / 2, enKeyState.PRESSED, enKeyState.NOT_PRESSED), enKeyState))
        End Get
    End Property

    Public Shared ReadOnly Property CapsLockState() As enLightState
        Get
            Update()
            ' Unlike getLockState, this requires the whole byte to equal 1, so a lock key that is
            ' on and held down at that moment (129) reads Off.
            Return (CType(IIf(keyState(CInt(Keys.Capital)) = CByte(1), enLightState.On, enLightState.Off), enLightState))
        End Get
    End Property

    Public Shared ReadOnly Property NumLockState() As enLightState
        Get
            Update()
            Return (CType(IIf(keyState(CInt(Keys.NumLock)) = CByte(1), enLightState.On, enLightState.Off), enLightState))
        End Get
    End Property

    Public Shared ReadOnly Property ScrollLockState() As enLightState
        Get
            Update()
            Return (CType(IIf(keyState(CInt(Keys.Scroll)) = CByte(1), enLightState.On, enLightState.Off), enLightState))
        End Get
    End Property
#End Region

End Class
End Namespace
