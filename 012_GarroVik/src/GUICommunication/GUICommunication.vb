Namespace GUICommunication
    ''' <summary>
    ''' Enumeration Class for different kind of GUI Control Objects (usually used for storing special Kindofdata into DictioneryEntries. Whether they can be displayed or not)
    ''' </summary>
    ''' <remarks></remarks>

    Public Enum enDisplayRegion
        Left
        Right
    End Enum

    Public Delegate Sub delegateDisplayUpdateInfo(ByVal oDisplayUpdateInfo As clsDisplayUpdateInfo)

#Region "Directions for Rule Notification"
    ''' <summary>
    ''' Rule notification passes this to observers so they know which side changed the value.
    ''' </summary>
    Public Enum enNotifyDirection
        PC_VALUE_CHANGED
        FW_VALUE_CHANGED
    End Enum

    ''' <summary>
    ''' Members are powers of two and combine, e.g. CTLight Or CTPro = 6. Test with And:
    ''' HasFlag(NOT_DEFINED) is True for every value because NOT_DEFINED is 0.
    ''' </summary>
    <Flags()> _
    Public Enum enApplication
        NOT_DEFINED = 0
        CMDLINE = 1
        CTLight = 2
        CTPro = 4
    End Enum


#End Region

#Region "Filter Groups"
    Public Enum enFilterGroupScope
        NOT_SPECIFIED = 0
        FWGroups = 1
        PCGroups = 2
    End Enum
#End Region

#Region "Varianten for SW_Version"

    ''' <summary>
    ''' This enumeration defines Keys to access the softwareSettings. (under CTL -> clsApplData.SoftwareLimitationSettings)
    ''' </summary>
    ''' <remarks>
    ''' INSERT HERE SOFTWARE LIMITATION KEYS AMONGST WHICH THE COMPLETENESS OF SOFTWARE FOR ERROR OCCURRENCE WILL BE CHECKED.
    ''' </remarks>
    Public Enum enSWSettingKey
        ''' <summary>
        ''' Starts at 1, so the default 0 is not a valid key.
        ''' </summary>
        MinRequiredCTVersion = 1
    End Enum

#End Region

#Region "Varianten for Start_Mode"
    Public Enum enStartMode
        ConsoleApp
        ConsoleProApp
        ConsoleLightApp
        CTLightApp
        CTProApp
    End Enum

    Public Enum enXMLStartMethod
        Standard
        Safemode
        Userdefined
    End Enum

    Public Enum enApplicationElement
        UNKNOWN = 0

        ''' <summary>
        ''' Members without a value take the previous value plus one, so UPLOAD_FACTORY_PARAMETER =
        ''' 5001.
        ''' </summary>
        DOWNLOAD_FACTORY_PARAMETER = 5000
        UPLOAD_FACTORY_PARAMETER
        DOWNLOAD_ADAPTIVE_PARAMETER = 5010
        ''' <summary>
        ''' This is 5011. A new member without a value placed after it would get 5012 and duplicate
        ''' DOWNLOAD_LOGICPOWER_PARAMETER.
        ''' </summary>
        UPLOAD_ADAPTIVE_PARAMETER
        DOWNLOAD_LOGICPOWER_PARAMETER = 5012
        UPLOAD_LOGICPOWER_PARAMETER
        DOWNLOAD_LOGICLINK_PARAMETER = 5020
        UPLOAD_LOGICLINK_PARAMETER
    End Enum

    Public Enum enSelection
        NONE
        ALL
        ADDED
        CHANGED
        AUTOMATIC
    End Enum

#End Region

End Namespace
