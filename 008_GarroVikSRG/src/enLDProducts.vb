''' <summary>
''' The license record stores ProductID as this enum's integer value, so existing values must keep
''' their numbers.
''' </summary>
Public Enum enLDProducts As Integer
    DriveTest_Internal = 64512
    AutoFlasher = 65024
    Diagnostics = 65488
    ConfigToolLight = &HFF00
    ConfigToolLightDriveTest_BckwdComp = &HF00C
    ConfigToolLightDriveTest = &HFF0C
    ConfigToolLightDongle = &HFF01
    ConfigToolLightFlashtool = &HFF0E   'this product fingerprint is used only for activation purposes. It uses the same license key data as the ConfigToolLight.
    ConfigToolProDriveTest = &HFFFC
    ConfigToolProFlashTool = &HFFFE
    ConfigToolPro = &HFFFF
    ''' <summary>
    ''' Names the license loaders use. FirmwareCommonTask + ProductID_Legacy_FirmwareCommonTask is
    ''' the ConfigTool Light mode (CT_LIGHT); an internal license without a product gets AllSystems.
    ''' </summary>
    AllSystems = ConfigToolPro
    UNDEFINED = 0
    FirmwareCommonTask = &HF000
    ProductID_Legacy_FirmwareCommonTask = &HF00
    CT_LIGHT = ConfigToolLight
    SWFlashing_UPDCON_2_0 = &HFE20
End Enum
