' Flag values combine bitwise, for example CTLight Or CTPro gives 6.
Namespace GUICommunication
    <Flags()> Public Enum enApplication
        NOT_DEFINED = 0
        CMDLINE = 1
        CTLight = 2
        CTPro = 4
    End Enum
End Namespace
