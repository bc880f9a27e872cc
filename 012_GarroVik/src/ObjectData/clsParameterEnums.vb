Namespace ObjectData

#Region "Flag ENUMS"
    Public Enum EnumParameterKind
        'Fehlende Info sollte nie eintreten... einfach vorbeugend
        Undefined = 0

        Adaptive = 1
        Factory = 2
        LD2_Factory = 3
        ' Parameter files CommHigh (001) checks the connected box's class against.
        LD = 4
        FWInterlock = 5
        FWInterlockBase = 6
    End Enum

    Public Enum EnumParameterMode
        MultiSlave = 0
        SingleSlave = 1
    End Enum

    Public Enum EnumVerify
        No
        Yes
        OnlySingleMode
    End Enum

    Public Enum EnumShowFunctionType
        AdaptiveHeader
        FactoryHeader
        AdaptivFactoryHeader
    End Enum

    Public Enum EnumKindOfMesseage
        SingleParameter = 0
        Download = 1
        Upload = 2
        Verify = 3
    End Enum

    ''' <summary>
    ''' Bit members hold byte counts (Bit32 = 4). Spezial members rise by one per 4 bits
    ''' (SpezialBit12 = 3) and reuse 1 and 2, so Bit8 equals SpezialBit4 and Bit16 equals
    ''' SpezialBit8: ToString and Select Case cannot tell these pairs apart.
    ''' </summary>
    Public Enum EnumDataSize
        Bit8 = 1
        Bit16 = 2
        Bit32 = 4

        SpezialBit4 = 1
        SpezialBit8 = 2
        SpezialBit12 = 3
    End Enum

    Public Enum EnumLanguage
        English = 0
        German = 1
    End Enum

    ''' <summary>
    ''' Values must stay equal to the F_ParameterTypeID noted above each member.
    ''' </summary>
    Public Enum EnumParameterType
        'F_ParameterTypeID = 1
        Header = 1
        'F_ParameterTypeID = 2
        Parameter = 2
        'F_ParameterTypeID = 3
        CRC_Header = 3
        'F_ParameterTypeID = 4
        CRC_Overall = 4
        'F_ParameterTypeID = 5
        ERROR_Time = 5
        'F_ParameterTypeID = 6
        ERROR_2B1B1B = 6
        'F_ParameterTypeID = 7
        DRIVETIME = 7
        'F_ParameterTypeID = 8
        OPERATIONTIME = 8
    End Enum

#End Region

#Region "Current User rights in AS new enum for Adaptive and Special Factory Parameters support only for A Parameters"

    ''' <summary>
    ''' Value 1 is unused. NotUsed and NeverToShow sit at 98 and 99, apart from the access levels 0
    ''' and 2 to 4.
    ''' </summary>
    Public Enum EnumUserRights
        None = 0

        Invisible = 2
        Read = 3
        ReadAndWrite = 4

        'Adaptive Parameterauflistung
        'User           Right
        'CUS   -   ED   -   RW    
        'CUS   -   SE   -   INV
        'LD    -   SE   -   RW

        'Factory Parameterauflistung
        'User           Right
        'CUS   -   ED   -   RO    
        'CUS   -   SE   -   RO
        'LD    -   SE   -   RW

        NotUsed = 98
        'Ein Parameter der noch nicht verwendet wird (wichtig zum anzeigen der Parameter)
        NeverToShow = 99
    End Enum

    'Zugriff auf den Parameter für die Verwendung
    Public Enum EnumUser
        CustomerCustomer = 0

        Customer = 1
        LD = 2
    End Enum 'EnumUser

    ''' <summary>
    ''' Yes is 0 here while EnumVerify has No at 0, so an unset value means protected here but not
    ''' verified there.
    ''' </summary>
    Public Enum EnumWriteProtection
        Yes = 0
        No = 1
    End Enum
#End Region

End Namespace
