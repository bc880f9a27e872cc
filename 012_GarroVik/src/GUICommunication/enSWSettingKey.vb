' Setting keys start at 1, so zero matches no defined key.
Namespace GUICommunication
    Public Enum enSWSettingKey
        MinRequiredCTVersion = 1
    End Enum
End Namespace
