' Declares enumerations for sound selection, connection state and sound variant, plus a
' parameterless callback delegate type; no behaviour is defined here.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Threading.Thread
Imports System.Windows.Forms.SendKeys
Imports GarroVik.Communication.DriveCommunication.CommunicationCore
Imports GarroVik.EpromImage


Namespace CommHigh

    ''' <summary>
    ''' Values are explicit, 0 to 2, so DISABLED is also the default of an unset field.
    ''' </summary>
    Public Enum enSoundSelection
        DISABLED = 0
        LOGICDRIVE = 1
        ANY_DEVICE = 2
    End Enum
    ''' <summary>
    ''' No explicit values, so GotoDisconnect is 0 and is the default.
    ''' </summary>
    Public Enum enConnectionState
        GotoDisconnect
        Disconnected
        Check4Alive
    End Enum
    ''' <summary>
    ''' Starting at 1 numbers the rest in order, e.g. Error1 = 4, Console_Beep = 10,
    ''' SystemSound_Question = 16; no member is 0.
    ''' </summary>
    Public Enum enSoundVariant
        Success1 = 1
        Success2
        Success3
        Error1
        Error2
        Error3
        Attention1
        Attention2
        Attention3
        Console_Beep
        Console_Beep2
        SystemSound_Beep
        SystemSound_Asterics
        SystemSound_Exclamation
        SystemSound_Hand
        SystemSound_Question
    End Enum

    ''' <summary>
    ''' Takes no arguments and returns nothing.
    ''' </summary>
    Public Delegate Sub delegateContinuousCBCallbackDelegate()

End Namespace
