' XML start methods, where Standard is zero and is the default for an unassigned value.
Namespace GUICommunication
    Public Enum enXMLStartMethod
        Standard
        Safemode
        Userdefined
    End Enum
End Namespace
