Namespace ObjectData
    ''' <summary>
    ''' How the application controller was started: not yet started, or through the application
    ''' framework with its main form (CommHigh's AppControllerStartMode).
    ''' </summary>
    Public Enum enStartMode
        None = 0
        AppFramework_MainForm = 1
    End Enum
End Namespace
