''' <summary>
''' Mode value passed to ApplicationActivationDialog's constructor; showUserDialog passes
''' ApplicationProductKeyDialog.
''' </summary>
Public Enum enActivationFormFunction As Integer
    ApplicationProductKeyDialog = 0
    ApplicationActivationKeyDialog = 1
End Enum
