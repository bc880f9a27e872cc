' Two display regions, numbered by default so that Left is 0 and Right is 1.
Namespace GUICommunication
    Public Enum enDisplayRegion
        Left
        Right
    End Enum
End Namespace
