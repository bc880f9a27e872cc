' NONE is zero, so an unassigned field of this type equals NONE.
Namespace GUICommunication
    Public Enum enSelection
        NONE
        ALL
        ADDED
        CHANGED
        AUTOMATIC
    End Enum
End Namespace
