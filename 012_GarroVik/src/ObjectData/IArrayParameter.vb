Namespace ObjectData

    ''' <summary>
    ''' A parameter that may be an array (numeric, per motor/PWM/MF channel or group, or 2-D):
    ''' what the firmware needs to size it.
    ''' </summary>
    Public Interface IArrayParameter
        Property SignedChr() As Char
        Property SignedEn() As enSigned
        Property Bitcount() As Integer
        Property ArrayParameter() As Char
        Property ArrayParameterEn() As enParameterarray
        Property ArraySizeNumeric() As Integer
        Property ArraySize_X() As Integer
        Property ArraySize_Y() As Integer
        ReadOnly Property IsMultiDimensional() As Boolean
    End Interface

End Namespace
