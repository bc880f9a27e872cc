''' <summary>
''' Warnings the dongle checks return in place of an enCommunicationErrors code. They are positive,
''' so a test of result &lt; OK still counts only the errors.
''' </summary>
Public Enum enCommunicationWarnings
    WARNING_INCOMPATIBLE_FIRMWARE_REV = 1
    WARNING_INCOMPATIBLE_CONTROLBOX = 2
End Enum
