Namespace ObjectData

    Public Enum EnumLanguage
        English = 0
        German = 1
    End Enum


    Public Enum EnumVerify
        No = 0
        Yes = 1
        OnlySingleMode = 2
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a zero value matches no parameter type.
    ''' </summary>
    Public Enum EnumParameterType
        Header = 1
        Parameter = 2
        CRC_Header = 3
        CRC_Overall = 4
        ''' <summary>
        ''' Field widths add up to 5 + 4 + 11 = 20 bits.
        ''' </summary>
        ERROR_Time = 5                ' = %0 Exponent 5bit , %0000 Mantisse 4 bit , %11111111111 Wert 11bit
        ''' <summary>
        ''' Field widths add up to 2 + 1 + 1 + 21 = 25 bits.
        ''' </summary>
        ERROR_2B1B1B = 6              ' = %00 Überstrom 2bit , %0 Übertemperatur 1bit , %0 Überspannung 1bit  , %000000000000000000000 Reserve 21 bit 
        DRIVETIME = 7                 ' ms , 32Bit
        OPERATIONTIME = 8             ' s  , 32Bit
    End Enum

    Public Enum EnumParameterKind
        Undefined = 0
        Adaptive = 1
        Factory = 2
        LD2_Factory = 3
    End Enum

    Public Enum EnumParameterMode
        MultiSlave = 0
        SingleSlave = 1
    End Enum

    Public Enum EnumUser
        CustomerCustomer = 0
        Customer = 1
        LD = 2
    End Enum

    Public Enum EnumShowFunctionType
        AdaptiveHeader = 0
        FactoryHeader = 1
        AdaptivFactoryHeader = 2
    End Enum


    ''' <summary>
    ''' Yes is 0, so an unset field means write-protected.
    ''' </summary>
    Public Enum EnumWriteProtection
        Yes = 0
        No = 1
    End Enum


    ''' <summary>
    ''' Values repeat (Bit8 and SpezialBit4 are both 1), so ToString and Select Case cannot tell
    ''' those members apart.
    ''' </summary>
    Public Enum EnumDataSize
        Bit8 = 1
        Bit16 = 2
        Bit32 = 4
        SpezialBit4 = 1
        SpezialBit8 = 2
        SpezialBit12 = 3
    End Enum


    '  Enthält die zu verwendeten Messagetypen
    Public Enum EnumKindOfMesseage
        SingleParameter = 0     ' Single parameter write - access usage     
        Download = 1            ' Memory download usage even if only changed parameter 
        Upload = 2              ' Memory Upload usage
        Verify = 3              ' Single Parameter Verify even it is done in DOWNLOAD action
    End Enum


    Public Enum EnumUserRights
        None = 0            ' nothing changed will be done and nothing will be downarded !
        Invisible = 2
        Read = 3
        ReadAndWrite = 4
        NotUsed = 98
        NeverToShow = 99
    End Enum

End Namespace
