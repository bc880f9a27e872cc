' Defines ISessionData, the contract a session object implements to expose the current customer,
' control box, firmware, branding, security role and shared data tables. It is followed by the
' enumerations the ObjectData namespace uses for parameters, files, rules and metadata. Lookups
' come in overload families that reach the same kind of object from an integer ID, a device type,
' a revision string, an existing object or an enum selector. GUI display updates go through
' registered delegates and the updateGUIDisplayUpdate methods. Option Strict On forbids implicit
' narrowing, so enum values need explicit conversion wherever they meet integers.
Option Explicit On
Option Strict On

Imports Garrovik.Communication

Namespace ObjectData
    ''' <summary>
    ''' Implementations carry mutable session state: the List(Of) properties return list references
    ''' whose contents any caller can change, and the settable properties let callers replace whole
    ''' objects.
    ''' </summary>
    Public Interface ISessionData

        Property XMLZipFileHandler As SQLDBXMLStore.clsXmlZipFileHandler

        ReadOnly Property Customer() As clsCustomer

        ReadOnly Property IsLDMember() As Boolean

        ReadOnly Property IsCCLT() As Boolean

        ReadOnly Property IsSecurityRoleLoaded() As Boolean

        ReadOnly Property IsDiagnosticsModeActive() As Boolean

        ''' <summary>
        ''' setControlbox can select by integer ID, by a ready clsControlbox, or by device type;
        ''' only the ID and type forms return a Boolean, and both take bIncludeUnsupportedCBType,
        ''' which is False when omitted.
        ''' </summary>
        Function setControlbox(ByVal intControlboxID As Integer, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As Boolean

        Sub setControlbox(ByVal oControlbox As clsControlbox)

        Function setControlbox(oCBType As Communication.EnumDevice, Optional bIncludeUnsupportedCBType As Boolean = False) As Boolean

        Function setDefaultControlbox() As Boolean


        Function getControlbox() As clsControlbox

        Function getControlbox(ByVal oControlboxType As Communication.EnumDevice, Optional bIncludeUnsupportedCBType As Boolean = False) As clsControlbox

        Function getControlbox(ByVal intCBID As Integer, Optional bIncludeUnsupportedCBType As Boolean = False) As clsControlbox

        ''' <summary>
        ''' Returns an enCommunicationErrors value rather than a Boolean, so callers must compare it
        ''' against that enum's members to learn whether the type can be used.
        ''' </summary>
        Function isControlboxAvailable(ByVal oCBType As Communication.EnumDevice) As enCommunicationErrors

        ''' <summary>
        ''' intControlboxID is an optional ByRef parameter: a caller passing a variable can read
        ''' back what the implementation assigns, while a caller omitting it gets the default -1 and
        ''' sees no result.
        ''' </summary>
        Function isControlboxTypeAvailableInCBList(ByVal oCBType As EnumDevice, Optional ByRef intControlboxID As Integer = -1) As Boolean

        ''' <summary>
        ''' Firmware resolves by firmware ID, by revision string alone, by revision with a control
        ''' box object or control box ID, by an enFWInterlockFWSelection member, or with no
        ''' argument; all but the enum and parameterless forms require bFWInterlockSubFWRevs
        ''' explicitly.
        ''' </summary>
        Overloads Function getFirmware(ByVal intFirmwareID As Integer, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        Overloads Function getFirmware(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        Overloads Function getFirmware(ByVal oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        Overloads Function getFirmware(ByVal intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        Overloads Function getFirmware(ByVal oFWInterlockFWSelection As enFWInterlockFWSelection) As clsFirmware

        Overloads Function getFirmware() As clsFirmware

        Function setFirmware(ByVal oFW As clsFirmware, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function setFirmware(ByVal strFWRevision As String, bFWInterlockSubFWRevs As Boolean) As Boolean


        ''' <summary>
        ''' Seven isFirmwareAvailable overloads mirror the getFirmware lookup keys; only the
        ''' overload taking a clsFirmware alone makes bFWInterlockSubFWRevs optional, defaulting to
        ''' True, so omitting it there equals passing True, not False.
        ''' </summary>
        Function isFirmwareAvailable(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function isFirmwareAvailable(ByVal intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function isFirmwareAvailable(ByVal oCBType As Communication.EnumDevice, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function isFirmwareAvailable(ByVal oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function isFirmwareAvailable(ByVal oFW As clsFirmware, Optional ByVal bFWInterlockSubFWRevs As Boolean = True) As Boolean

        Function isFirmwareAvailable(ByVal intCBID As Integer, ByVal oFW As clsFirmware, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        Function isFirmwareAvailable(ByVal oCB As clsControlbox, ByVal oFW As clsFirmware, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' getBranding accepts nothing, a customer, a branding ID or a member of enBranding
        ''' declared further down.
        ''' </summary>
        Overloads Function getBranding() As clsBranding

        Overloads Function getBranding(ByVal oCustomer As clsCustomer) As clsBranding

        Overloads Function getBranding(ByVal intBrandingID As Integer) As clsBranding

        Overloads Function getBranding(ByVal oEnBranding As enBranding) As clsBranding

        ''' <summary>
        ''' Each parameterless method signals one kind of change; the bus collision signal also has
        ''' an overload carrying the specific IMultiDeviceControlbox.EnumCANError.
        ''' </summary>
        Sub updateGUIDisplayUpdate_CBSwitch()
        Sub updateGUIDisplayUpdate_COMStateChanged()
        Sub updateGUIDisplayUpdate_BusCollisionError()
        Sub updateGUIDisplayUpdate_BusCollisionError(oCANDeviceError As IMultiDeviceControlbox.EnumCANError)

        ''' <summary>
        ''' Pair each added delegateDisplayUpdateInfo with a later
        ''' removeGUIDisplayUpdateInfoDelegate call passing the same delegate once the receiver no
        ''' longer wants updates.
        ''' </summary>
        Sub addGUIDisplayUpdateInfoDelegate(ByVal d As GUICommunication.delegateDisplayUpdateInfo)

        Sub removeGUIDisplayUpdateInfoDelegate(ByVal d As GUICommunication.delegateDisplayUpdateInfo)

        Overloads Sub updateGUIDisplayUpdate(ByVal oDisplayUpdateInfo As GUICommunication.clsDisplayUpdateInfo)

        Function getPCParameterCommonHT(intPCCID As Integer) As clsPCParamCommon

        Property SecurityRole As clsSecurityrole

        Function getSecurityRoleFromCustomer(oCustomer As clsCustomer) As clsSecurityrole

        ''' <summary>
        ''' BigFlatTable, UserStickList and Brandings are read-write, so any holder of the session
        ''' can swap them for other instances.
        ''' </summary>
        Property BigFlatTable As clsBigFlatTable

        Property UserStickList As List(Of clsUserstick)

        Property Brandings As List(Of clsBranding)
    End Interface

    ''' <summary>
    ''' Values start at 1, so an uninitialised enArrayDimension variable holds 0, which matches no
    ''' member.
    ''' </summary>
    Public Enum enArrayDimension
        ARRAY = 1
        ARRAY_X = 2
        ARRAY_Y = 3
    End Enum

    ''' <summary>
    ''' Members are numbered implicitly from 0, so PC_FROM_FW_PARAMETERS is 2 and RESERVED is 4;
    ''' reordering changes the number of every member after the move.
    ''' </summary>
    Public Enum enCalcDirection
        NOT_SPECIFIED
        ONE_TO_ONE
        PC_FROM_FW_PARAMETERS
        FW_FROM_PC_PARAMETERS
        RESERVED
    End Enum

    ''' <summary>
    ''' Brackets escape DECIMAL, BOOLEAN and BYTE, which are Visual Basic keywords and could not
    ''' otherwise name members.
    ''' </summary>
    Public Enum enDatatypes

        NOT_SPECIFIED
        [DECIMAL]
        [BOOLEAN]
        [BYTE]
    End Enum

    Public Enum enEndian
        LITTLE_ENDIAN
        BIG_ENDIAN
        NOT_DEFINED
    End Enum

    Public Enum enFWInterlockFWSelection
        ActualFW
        BaseFW
        EndPointFW
        CurrentLocalParameterFW
        DefinedLocalParameterFW
    End Enum

    ''' <summary>
    ''' GLOBAL is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Public Enum enFWParameterGroupType
        LCL
        [GLOBAL]
    End Enum

    Public Enum enFWParameterType
        NOT_SPECIFIED
        SIMPLE
        COMPLEX
    End Enum

    Public Enum enFWValueMode
        Hex00
        HexFF
    End Enum

    ''' <summary>
    ''' Implicit numbering gives UNKNOWN 0 and LPF_PARAMETERFILE 4, whereas enFileTypeFileDialog
    ''' gives LPF_PARAMETERFILE 0, so converting between the two enums must go by name rather than
    ''' by integer cast.
    ''' </summary>
    Public Enum enFileType
        UNKNOWN
        LCF_CONFIGFILE
        LDL_LICENSEFILE
        LDC_LICENSEFILE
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
        CSV_COMMASEPARATEDVALUEFILE
        BIN_BINARYIMAGEFILE
        BIN_LOGICLINKENCRYPTEDFLASHIMAGEFILE
        TEA_ENCRYPTEDFLASHIMAGEFILE
        HEX_HEXIMAGEFILE
        JOS_CONTAINERFILE
        LHI_INTELHEXIMAGEFILE
        XML_INFOFILE
        ZIP_FILE
        LL_PARAMETERFILE
    End Enum


    ''' <summary>
    ''' Holds its own numbering from 0; TEA_ENCRHEXIMAGEFILE has no member of the same name in
    ''' enFileType, so a name-based conversion finds no match for it.
    ''' </summary>
    Public Enum enFileTypeFileDialog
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
        TEA_ENCRHEXIMAGEFILE
        JOS_CONTAINERFILE
        LL_PARAMETERFILE
    End Enum

    Public Enum enFirmwarePlatform

        NotDefined = -1
        Unknown = 0
        BasicSFamily = 1
        LogicDriveFamily = 2
        '
        ' >> Be sure that you adapt the configuration of the DBMS
        '
    End Enum

    Public Enum enGUIElementType
        NOT_SPECIFIED
        LABEL
        TEXTBOX
        CHECKBOX
        COMBOBOXELEMENT
        TRACKBAR
        TABCONTROL
        RADIOBUTTON
        ENHANCEDDATAGRIDVIEW
    End Enum

    Public Enum enLCLDisplay
        Automatic
        Disable
        Permission
    End Enum

    Public Enum enMetadataScope

        NOTSPECIFIED
        PARAMETERSETCOLLECTION
        PARAMETERSET
    End Enum

    Public Enum enMetadataSizeReduction
        None
        Minimum
        Maximum
    End Enum

    Public Enum enMetadataType

        NOTSPECIFIED
        ORIGINATOR
        CREATIONDATE
        USER
        DATETIMEOFCHANGE
        BUILDNR
        PCVERSION
        PARAMFILE
        COMMENT
        INTERNAL
    End Enum

    Public Enum enPCFWRelationtype

        NOT_SPECIFIED
        EINS_ZU_EINS
        PC_PARAM_IN_DATENZEILE
        FW_PARAM_IN_DATENZEILE
    End Enum

    ''' <summary>
    ''' Numbering starts at 1 and continues implicitly: BITFIELD is 2, GENERAL 3, COMPLEX 4,
    ''' BITFIELDCOMPOUND 5, and 0 matches no member.
    ''' </summary>
    Public Enum enParameterDataType
        BITVECTOR = 1
        BITFIELD
        GENERAL
        COMPLEX
        BITFIELDCOMPOUND
    End Enum

    Public Enum enParameterStructureType
        NotDefined = -1
        Unknown = 0
        MultiPS = 1
        FWInterlock = 2
        '
        ' >> Be sure that you adapt the configuration of the DBMS
        '
    End Enum

    Public Enum enParameterarray

        NONE
        NUMERIC
        MOTORCHANNEL
        MOTORGROUP
        PWMCHANNEL
        PWMGROUP
        MFCHANNEL
        MFGROUP
        ACTUATORVARIANT
    End Enum

    Public Enum enRulesDependency

        NOT_SPECIFIED
        DEPENDENCY
        VALUE
        VISIBILITY
        UPDATE
        TRANSMUTATION
    End Enum

    Public Enum enRulesDirection

        NOT_SPECIFIED
        PC_PC
        FW_FW
    End Enum

    Public Enum enRulesVisualization

        NOT_SPECIFIED
        DISABLED
        INVISIBLE
        INVISIBLE_SHIFTING
    End Enum

    Public Enum enSigned
        NOT_SPECIFIED
        SIGNED
        UNSIGNED
    End Enum

    ''' <summary>
    ''' Each colour occupies its own bit, so RED Or GREEN gives 6 and stays distinguishable; without
    ''' the Flags attribute ToString prints such a combination as the number.
    ''' </summary>
    Public Enum enUserStickColor
        BLACK = 1
        RED = 2
        GREEN = 4
        YELLOW = 8
    End Enum

    ''' <summary>
    ''' Flags lets Read Or Write combine into 3, meaning both; test a single right with HasFlag or
    ''' And.
    ''' </summary>
    <Flags()>
    Public Enum enACL_Layout
        Read = 1
        Write = 2
    End Enum

    Public Enum enFirmwareMemoryMap
        ParameterBlock = 0
        FlashDefinitionBlock = 1
    End Enum

    ''' <summary>
    ''' The hex literals give Locked 0, LD 255 and LD_FFFFF 65535, the values
    ''' getBranding(enBranding) can receive by member.
    ''' </summary>
    Public Enum enBranding
        Locked = &H0
        LD = &HFF
        LD_FFFFF = &HFFFF
    End Enum

    Public Enum enValueRulesUnitType
        DISABLED
        MILLIMETER
        INCHES
    End Enum
End Namespace
