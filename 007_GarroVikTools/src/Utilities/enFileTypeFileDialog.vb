Namespace Utilities
''' <summary> All supported file types that can be selected in the file dialog</summary>
Public Enum  enFileTypeFileDialog
    ''' <summary>
    ''' Values are implicit and start at 0 in this order, so LPF_PARAMETERFILE is the default value.
    ''' </summary>
    LPF_PARAMETERFILE
    LPT_PARAMETERFILE
    DORTERIO_DIFFERENTIALPARAMETERFILE
    LDD_DIAGNOSISDATAFILE
    LDT_DRIVETTESTTESTSEQUENCEFILE
    LCT_IUCHARACTERISTICFILE
    LCD_HWCALIBDATAFILE
    LFP_PARAMETERFILE
    LAP_PARAMETERFILE
    LPC_PARAMETERFILE
    BIN_BINARYIMAGEFILE
    HEX_HEXIMAGEFILE
End Enum
End Namespace
