Namespace ObjectData
    ''' <summary>
    ''' Numbering starts at 1, so a default-initialized field holds 0, which is not a member.
    ''' </summary>
    Public Enum enArrayDimension
        ARRAY = 1
        ARRAY_X = 2
        ARRAY_Y = 3
    End Enum

    ''' <summary>
    ''' 255 and 65535 are the all-ones byte and 16-bit word (0xFF, 0xFFFF). Locked = 0 is what
    ''' an unassigned field reads as.
    ''' </summary>
    Public Enum enBranding
        Unknown = -1
        Locked = 0
        LD = 255
        LD_FFFFF = 65535
        ''' <summary>
        ''' Names CommHigh (001) compares with: None (no control box object), ANY (a filter that
        ''' takes every branding) and the service/debug brandings. Their IDs are not known here, so
        ''' they lie outside the 16 bits a box reports and no box reads as one of them.
        ''' </summary>
        None = -2
        ANY = -3
        Admin = &H10001
        Service = &H10002
        DEBUG_BRANDING = &H10003
        EXTENDED_DEBUG_BRANDING = &H10004
        STANDARD_BRANDING_DEBUG_ADVANCED = &H10005
    End Enum

    ''' <summary>
    ''' NOT_SPECIFIED = 0 is the value of an unset field, so callers must treat it as "no
    ''' direction" rather than as a calculation mode.
    ''' </summary>
    Public Enum enCalcDirection
        NOT_SPECIFIED = 0
        ONE_TO_ONE = 1
        PC_FROM_FW_PARAMETERS = 2
        FW_FROM_PC_PARAMETERS = 3
        RESERVED = 4
    End Enum

    ''' <summary>
    ''' Enumeration of the possible data types of paramters.
    ''' Remark: Bool = Boolean.
    '''         Boolean values are stored as byte values in user interface and configuration software
    '''         In this configuration software we use the 'Bool' as data type for parameters (to distinguish from other byte-parameters).
    ''' </summary>
    Public Enum enDatatypes
        NOT_SPECIFIED = 0
        [DECIMAL] = 1
        [BOOLEAN] = 2
        [BYTE] = 3
    End Enum

    ''' <summary>
    ''' Used by getFirmware(enFWInterlockFWSelection). ActualFW = 0 is selected when the value
    ''' is left unset.
    ''' </summary>
    Public Enum enFWInterlockFWSelection
        ActualFW = 0
        BaseFW = 1
        EndPointFW = 2
        CurrentLocalParameterFW = 3
        DefinedLocalParameterFW = 4
    End Enum

    Public Enum enFWParameterType
        NOT_SPECIFIED = 0
        SIMPLE = 1
        COMPLEX = 2
    End Enum

    ''' <summary>
    ''' Chooses the fill value, 0x00 or 0xFF, that calculateAllParameters writes to target
    ''' parameters outside the selected parameter set.
    ''' </summary>
    Public Enum enFWValueMode
        Hex00 = 0
        HexFF = 1
    End Enum

    ''' <summary>
    ''' The same file types are numbered differently in enFileTypeFileDialog. For example,
    ''' LPF_PARAMETERFILE is 4 here and 0 there, so convert between the two by name, never by
    ''' integer cast.
    ''' </summary>
    Public Enum enFileType
        UNKNOWN = 0
        LCF_CONFIGFILE = 1 'feste Dateiendung!
        LDL_LICENSEFILE = 2 'feste Dateiendung!
        LDC_LICENSEFILE = 3 'feste Dateiendung!
        LPF_PARAMETERFILE = 4
        LPT_PARAMETERFILE = 5
        DORTERIO_DIFFERENTIALPARAMETERFILE = 6
        LDD_DIAGNOSISDATAFILE = 7
        LDT_DRIVETTESTTESTSEQUENCEFILE = 8
        LCT_IUCHARACTERISTICFILE = 9
        LCD_HWCALIBDATAFILE = 10
        LFP_PARAMETERFILE = 11
        LAP_PARAMETERFILE = 12
        LPC_PARAMETERFILE = 13
        CSV_COMMASEPARATEDVALUEFILE = 14
        ''' <summary>
        ''' Programmierimage (Listwise)
        ''' </summary>
        ''' <remarks></remarks>
        BIN_BINARYIMAGEFILE = 15 'inkl. .BIN-Datei bzw. entpacktem Verzeichnis
        ''' <summary>
        ''' Programmierimage (verschlüsselt)
        ''' </summary>
        ''' <remarks></remarks>
        BIN_LOGICLINKENCRYPTEDFLASHIMAGEFILE = 16
        ''' <summary>
        ''' Programmierimage (verschlüsselt)
        ''' </summary>
        ''' <remarks></remarks>
        TEA_ENCRYPTEDFLASHIMAGEFILE = 17
        HEX_HEXIMAGEFILE = 18
        ''' <summary>
        ''' Container für die einzelnen vorgegebenen Files, inkl. Metadaten
        ''' </summary>
        ''' <remarks></remarks>
        JOS_CONTAINERFILE = 19
        LHI_INTELHEXIMAGEFILE = 20 '.HEX Intel file format we get
        XML_INFOFILE = 21
        ZIP_FILE = 22
        LL_PARAMETERFILE = 23
        IMAGE_TAR_POINTER_FILE = 24
    End Enum

    ''' <summary>
    ''' Starts at 0 with no gaps and lacks several enFileType members (configuration and license
    ''' files, XML, ZIP, encrypted and Intel HEX images).
    ''' </summary>
    Public Enum enFileTypeFileDialog
        LPF_PARAMETERFILE = 0
        LPT_PARAMETERFILE = 1
        DORTERIO_DIFFERENTIALPARAMETERFILE = 2
        LDD_DIAGNOSISDATAFILE = 3
        LDT_DRIVETTESTTESTSEQUENCEFILE = 4
        LCT_IUCHARACTERISTICFILE = 5
        LCD_HWCALIBDATAFILE = 6
        LFP_PARAMETERFILE = 7
        LAP_PARAMETERFILE = 8
        LPC_PARAMETERFILE = 9
        CSV_COMMASEPARATEDVALUEFILE = 10
        BIN_BINARYIMAGEFILE = 11 'inkl. .BIN-Datei bzw. entpacktem Verzeichnis
        HEX_HEXIMAGEFILE = 12
        ''' <summary>
        ''' The name differs from enFileType.TEA_ENCRYPTEDFLASHIMAGEFILE, so a name-based
        ''' mapping between the two enums does not match this member.
        ''' </summary>
        TEA_ENCRHEXIMAGEFILE = 13
        JOS_CONTAINERFILE = 14 'inkl. .JOS-Verzeichnis
        LL_PARAMETERFILE = 15
    End Enum

    ''' <summary>
    ''' Enumeration der Elemente – um mit variabler Rückgabe arbeiten zu könnnen.
    ''' </summary>
    Public Enum enGUIElementType
        NOT_SPECIFIED = 0
        LABEL = 1
        TEXTBOX = 2
        CHECKBOX = 3 'Hinweis: CheckBox - Im Prinzip wird ein Byte oder Bitvektor angezeigt, wobei ‚0x00’ (Bit(s)=0) default ‚kein Check’ ist und 'no Hex(FF)' = ‚ ‚Check’ - bzw. ‚checked’
        COMBOBOXELEMENT = 4
        TRACKBAR = 5
        TABCONTROL = 6
        RADIOBUTTON = 7
        ENHANCEDDATAGRIDVIEW = 8
    End Enum


    ''' <summary>
    ''' Automatic = 0 is what an unassigned field holds, so unset values get automatic range
    ''' handling rather than Disable.
    ''' </summary>
    Public Enum enLCLDisplay

        ''' <summary>
        ''' Automatisch:
        ''' Der konkrete Auswahlbereich wird nach dem Einschalten und im Fall eines unzulässigen Bereichs
        ''' Default auf dem zugelassenen Bereich eingestellt.
        ''' Wird der Parameter durch den Dialog angepasst, so ist immer ein ausreichender Überdeckungsbereich sichergestellt.
        ''' </summary>
        ''' <remarks></remarks>
        Automatic = 0

        Disable = 1 'Aus: Die enthaltenden Parameter werden grundsätzlich nicht auf Grenzwertverletzung überprüft.

        Permission = 2

    End Enum

    Public Enum enMetadataScope

        NOTSPECIFIED = 0
        PARAMETERSETCOLLECTION = 1
        PARAMETERSET = 2
        ' Scopes of the metadata CommHigh (001) reads from an EEPROM image header and from the
        ' global parameter block.
        EPROM_IMAGE = 3
        GlobalParameterDominant = 4
    End Enum

    ''' <summary>
    ''' Value 1 is not used. Only None, 2 and 3 are named, so a stored 1 is not a member.
    ''' </summary>
    Public Enum enMetadataSizeReduction
        [None] = 0
        Minimum = 2
        Maximum = 3
    End Enum

    Public Enum enMetadataType

        NOTSPECIFIED = 0
        ORIGINATOR = 1
        CREATIONDATE = 2
        [USER] = 3
        DATETIMEOFCHANGE = 4
        BUILDNR = 5
        PCVERSION = 6
        PARAMFILE = 7
        [COMMENT] = 8
        INTERNAL = 9

    End Enum

    Public Enum enPCFWRelationtype
        NOT_SPECIFIED = 0
        EINS_ZU_EINS = 1
        PC_PARAM_IN_DATENZEILE = 2
        FW_PARAM_IN_DATENZEILE = 3
    End Enum

    Public Enum enParameterContextType
        NONE = 0
        PRODUCTYPE = 1
        PRODUCTVARIANT = 2
        NOT_AVAILABLE = -1
        PT = 3
        PV = 4
        BinaryRevision = 5
        PRODUCT_TYPE = 6
        PRODUCT_VARIANT_TYPE = 7
        PAR_CONTEXT_UNDEFINED = 8
    End Enum

    ''' <summary>
    ''' Read Or Write = 3 means both rights. Test single rights with And or HasFlag, not
    ''' equality. None (0) means no access.
    ''' </summary>
    <Flags>
    Public Enum enACL_Layout
        None = 0
        Read = 1
        Write = 2
        ReadWrite = Read Or Write
    End Enum

    ''' <summary>
    ''' Enumeration for the Parameter Data Types.
    ''' </summary>
    Public Enum enParameterDataType
        BITVECTOR = 1
        BITFIELD = 2
        GENERAL = 3
        COMPLEX = 4
        BITFIELDCOMPOUND = 5
        ''' <summary>
        ''' Kinds the EEPROM image helpers (CommHigh) tell apart beside the stored types: PC-side
        ''' parameter, firmware parameter, text, block of parameters, register array and the
        ''' physical calibration helpers.
        ''' </summary>
        PCC = 6
        FW_Para = 7
        [String] = 8
        Block = 9
        cArrayRegisterFwParameterCommon = 10
        CPhysCalHlpSimpleInt = 11
        CPhysCalHlpSimpleFloat = 12
        CPhysCalHlpSimpleDouble = 13
        CPhysCalHlpComplex = 14
    End Enum

    ''' <summary>
    ''' Enum defining the possible file structure
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enParameterStructureType
        ''' <summary>
        ''' NotDefined = -1 is distinct from Unknown = 0. A default-initialized field reads
        ''' Unknown, never NotDefined.
        ''' </summary>
        NotDefined = -1
        ''' <summary>
        ''' Undefined values (e.g. NOT_SPECIFIED, default value...)
        ''' </summary>
        ''' <remarks></remarks>
        Unknown = 0
        ''' <summary>
        ''' Multi_ParameterSet structure
        ''' </summary>
        ''' <remarks></remarks>
        MultiPS = 1
        ''' <summary>
        ''' FWInterLock structure
        ''' </summary>
        ''' <remarks></remarks>
        FWInterlock = 2
        ''' <summary>
        ''' Single Parameter_Set structure
        ''' </summary>
        ''' <remarks></remarks>
        SinglePS = 3
        ''' <summary>
        ''' Structures of the metadata CommHigh (001) reads from dongles and from the global
        ''' parameter/parametrization-info blocks of a box.
        ''' </summary>
        DONGLE_STRUCTURE1 = 4
        MASTER_DONGLE_STRUCTURE = 5
        GLOBAL_PARAMETER_DOMINANT = 6
        GLOBAL_PARAMETER_GC500 = 7
    End Enum

    Public Enum enParameterarray
        NONE = 0
        NUMERIC = 1
        MOTORCHANNEL = 2
        MOTORGROUP = 3
        PWMCHANNEL = 4
        PWMGROUP = 5
        MFCHANNEL = 6
        MFGROUP = 7
        ACTUATORVARIANT = 8
    End Enum

    Public Enum enRulesDependency
        ''' <summary>
        ''' Not specified
        ''' </summary>
        ''' <remarks></remarks>
        NOT_SPECIFIED = 0
        ''' <summary>
        ''' Regel zur Bedienbarkeit eines Parameters: Ist keine Bedienung zulässig, so ist auch kein Eintrag in der XML-Datei vorhanden
        ''' und der bisherige Wert bleibt erhalten. Sonst erfolgt die Bedienung laut DependentType und bei der Bestätigung (Änderung) erfolgt
        ''' das Setzen von Abhängigkeitsbeziehungen laut DependentDir. Werden rechnerisch betroffene (abhängige, geschaltete) Dateninhalte
        ''' auf den entsprechend verknüpften Widget ausgegeben, dann sind auch immer alle Parameter in dieser Daten-Property vorhanden:
        ''' Ist ein Parameter auf dem WS in der Liste der Ist-Werte nicht vorhanden, dann wird der Widget deaktiviert.
        ''' </summary>
        DEPENDENCY = 1
        ''' <summary>
        ''' Für die Darstellung und Bedienung ist die Angabe von Default-Werten in der XML-Datei zwingend notwendig, da eine Parameterbedienbarkeit
        ''' gegen einen Von-Bereich hin (minimal) gegeben ist und der WS entweder in diesem Zustand oder in dem als Ist-Wert in der Parameterliste
        ''' vorhandenen vorliegen kann. Default-Wert wird auch berechnet, falls Visibility im Kalibrierdialog gegeben ist.
        ''' </summary>
        VALUE = 2
        ''' <summary>
        ''' Ist keine Anzeige erforderlich, so ist auch kein Eintrag in der XML-Datei vorhanden.
        ''' Default-Wert wird berechnet, falls Visibility außerhalb des Kalibrierdialogs gegeben ist.
        ''' </summary>
        VISIBILITY = 3
        ''' <summary>
        ''' UPDATE is the dependent type whose rules with Set="A" are skipped when
        ''' calculateAllParameters gets bIgnoreExecuteUpdateRules = True.
        ''' </summary>
        UPDATE = 4
        TRANSMUTATION = 5
    End Enum

    Public Enum enRulesDirection
        NOT_SPECIFIED = 0
        PC_PC = 1
        FW_FW = 2
    End Enum

    Public Enum enRulesVisualization
        NOT_SPECIFIED = 0
        DISABLED = 1
        INVISIBLE = 2
        INVISIBLE_SHIFTING = 3
    End Enum

    Public Enum enSigned
        NOT_SPECIFIED = 0
        SIGNED = 1
        UNSIGNED = 2
    End Enum

    ''' <summary>
    ''' Enumeration for the Number of the default userstick Color.
    ''' </summary>
    Public Enum enUserStickColor
        ''' <summary>
        ''' The values are single bits (1, 2, 4, 8), but there is no Flags attribute, so a
        ''' combination such as 3 prints as a number and matches no member.
        ''' </summary>
        BLACK = &H1
        RED = &H2
        GREEN = &H4
        YELLOW = &H8
    End Enum

    Public Enum enValueRulesUnitType
        DISABLED = 0
        MILLIMETER = 1
        INCHES = 2
    End Enum

End Namespace

Namespace SQLDBXMLStore
    ''' <summary>
    ''' The values run from 0 to 64 without gaps. Inserting a member anywhere but the end
    ''' renumbers every member after it.
    ''' </summary>
    Public Enum enTableNames
        ControlBox = 0
        ControlBoxCustomName = 1
        Customer = 2
        DefaultValue = 3
        Firmware = 4
        FirmwareParameter = 5
        FirmwareStruct = 6
        FWParameterGroup = 7
        FWParameterSet = 8
        FWParameterSetCollection = 9
        FWParameterSetDetail = 10
        FWRelationType = 11
        Help = 12
        Language = 13
        Metadata = 14
        MetadataTemplate = 15
        MetadataType = 16
        PCFWMapping = 17
        PCFWMappingArgument = 18
        PCFWMappingType = 19
        PCParameterDefinition = 20
        PCParameterExtended = 21
        PCParameterDefaultValue = 22
        PCParameterGroup = 23
        PCParameterType = 24
        Rules = 25
        RulesArgument = 26
        SecurityRole = 27
        SoftwareSettings = 28
        UserStick = 29
        View = 30
        ParameterFirmwareMapping = 31
        Log = 32
        ListOfValue = 33
        BigFlatTable = 34
        Branding = 35
        TestSetCollection = 36
        CBFWMapping = 37
        DiagnosisData = 38
        DiagnosisFaultsData = 39
        DiagnosisCBInfoData = 40
        DiagnosisExtendedParameterConfigRev = 41
        PCCDummy = 42
        ComparerElement = 43
        HeaderElement = 44
        ConversionFormula = 45
        DriveTestParameter = 46
        DriveTestTestSequence = 47
        DriveTestRange = 48
        DriveTestMeasurementV1 = 49
        DriveTestMeasurement = 50
        ParamSetModificationFile = 51
        ParamSetModificationParameter = 52
        Config = 53
        ConfigData = 54
        ExtendedParameterBlock = 55
        CBFWInterlock = 56
        LogicDriveAFParameterDefinition = 57
        LogicDriveAFParameter = 58
        ApplicationSettings = 59
        LogicLinkLLParameterDefinition = 60
        LogicLinkParameter = 61
        LogicLinkEnum = 62
        LogicLinkGroup = 63
        LogicLinkProductionParameter = 64
        LogicDrive2FactoryParameterSetDefinition = 65
        LogicDrive2FactoryParameter = 66
    End Enum
End Namespace
