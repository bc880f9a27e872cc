<System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.42")> _
Public Delegate Sub delegateActivateCompletedHandler(ByVal sender As Object, ByVal e As clsActivateCompletedEventArgs)


Public Enum enActivationFormFunction As Integer
    ''' <summary>
    ''' Passed to setFormSettings to choose the dialog mode; showUserDialog only uses
    ''' ApplicationRequestKeyDialog.
    ''' </summary>
    ApplicationRequestKeyDialog = 0
    ApplicationActivationKeyDialog = 1
End Enum


Public Enum enLDProducts As Integer
    'Product codes
    '               Software   
    DriveTest_Internal = &HFC00
    AutoFlasher = &HFD00

    ' Activation product codes assigned in SoftwareRegistrationDB.tblAccount
    'Product Codes below should also be included in tblProduct
    ConfigToolLight = &HFF00
    ConfigToolLightDriveTest = &HF00C
    ''' <summary>
    ''' Equals &amp;HFF01, one above ConfigToolLight.
    ''' </summary>
    ConfigToolLightDongle = ConfigToolLight + 1
    ConfigToolLightFlashtool = &HFF0E

    ConfigToolProDriveTest = &HFFFC
    ConfigToolProFlashTool = &HFFFE
    ''' <summary>
    ''' &amp;HFFFF (65535) is the default product ID of clsSoftwareActivation.
    ''' </summary>
    ConfigToolPro = &HFFFF
End Enum
