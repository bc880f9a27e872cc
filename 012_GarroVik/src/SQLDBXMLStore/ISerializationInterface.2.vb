' Declares ISerializationInterface, through which an implementing object produces its own XML text
' via toXML, and enTableNames, one member per table name in the SQLDBXMLStore namespace. Option
' Strict On means any integer use of enTableNames needs an explicit conversion.
Option Explicit On
Option Strict On

Namespace SQLDBXMLStore
    Public Interface ISerializationInterface
        ''' <summary>
        ''' Serializes the object to an XML string
        ''' </summary>
        Function toXML() As String
    End Interface

    ''' <summary>
    ''' Members are numbered implicitly from 0 in declaration order, so ControlBox is 0,
    ''' ControlBoxCustomName 1 and Customer 2; inserting a member anywhere but the end renumbers
    ''' every later one, and ToString yields the member name, e.g. ControlBox.
    ''' </summary>
    Public Enum enTableNames
        ControlBox
        ControlBoxCustomName
        Customer
        DefaultValue
        Firmware
        FirmwareParameter
        FirmwareStruct
        FWParameterGroup
        FWParameterSet
        FWParameterSetCollection
        FWParameterSetDetail
        FWRelationType
        Help
        Language
        Metadata
        MetadataTemplate
        MetadataType
        PCFWMapping
        PCFWMappingArgument
        PCFWMappingType
        PCParameterDefinition
        PCParameterExtended
        PCParameterDefaultValue
        PCParameterGroup
        PCParameterType
        Rules
        SecurityRole
        SoftwareSettings
        UserStick
        View
        ParameterFirmwareMapping
        Log
        ListOfValue
        BigFlatTable
        Branding
        TestSetCollection
        CBFWMapping
        DiagnosisData
        DiagnosisFaultsData
        DiagnosisCBInfoData
        DiagnosisExtendedParameterConfigRev
        PCCDummy
        ComparerElement
        HeaderElement
        ConversionFormula
        DriveTestParameter
        DriveTestTestSequence
        DriveTestRange
        DriveTestMeasurementV1
        DriveTestMeasurement
        ParamSetModificationFile
        ParamSetModificationParameter
        Config
        ConfigData
        ExtendedParameterBlock
        CBFWInterlock
        LogicDriveAFParameterDefinition
        LogicDriveAFParameter
        ApplicationSettings
        LogicLinkLLParameterDefinition
        LogicLinkParameter
        LogicLinkEnum
        LogicLinkGroup
        LogicLinkProductionParameter
    End Enum
End Namespace
