' Element codes where each download value is even and its upload counterpart follows at the next
' odd number, for example 5010 and 5011.
Namespace GUICommunication
    Public Enum enApplicationElement
        UNKNOWN = 0
        DOWNLOAD_FACTORY_PARAMETER = 5000
        UPLOAD_FACTORY_PARAMETER = 5001
        DOWNLOAD_ADAPTIVE_PARAMETER = 5010
        UPLOAD_ADAPTIVE_PARAMETER = 5011
        DOWNLOAD_LOGICPOWER_PARAMETER = 5012
        UPLOAD_LOGICPOWER_PARAMETER = 5013
        DOWNLOAD_LOGICLINK_PARAMETER = 5020
        UPLOAD_LOGICLINK_PARAMETER = 5021
    End Enum
End Namespace
