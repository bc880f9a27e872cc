' Start modes are numbered explicitly from 0 to 4, and ConsoleApp is the zero default.
Namespace GUICommunication
    Public Enum enStartMode
        ConsoleApp = 0
        ConsoleProApp = 1
        ConsoleLightApp = 2
        CTLightApp = 3
        CTProApp = 4
    End Enum
End Namespace
