' Direction of a value change; PC_VALUE_CHANGED is zero, the default for unset fields.
Namespace GUICommunication
    Public Enum enNotifyDirection
        PC_VALUE_CHANGED
        FW_VALUE_CHANGED

    End Enum
End Namespace
