' NOT_SPECIFIED is zero, so an unset field of this type reads as it.
Namespace GUICommunication
    Public Enum enFilterGroupScope
        NOT_SPECIFIED
        FWGroups
        PCGroups
    End Enum
End Namespace
