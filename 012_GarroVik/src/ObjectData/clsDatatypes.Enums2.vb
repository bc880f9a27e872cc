Option Explicit On
Option Strict On

Imports Garrovik.Communication

Namespace ObjectData

    ''' <summary>
    ''' NOT_DEFINED is last, so a default-initialized field reads as LITTLE_ENDIAN, not NOT_DEFINED.
    ''' </summary>
    Public Enum enEndian
        LITTLE_ENDIAN
        BIG_ENDIAN
        NOT_DEFINED
    End Enum

    Public Enum enFWParameterGroupType
        LCL
        [GLOBAL]
    End Enum

    ''' <summary>
    ''' NotDefined (-1) and Unknown (0) are separate states; a default-initialized field reads as
    ''' Unknown.
    ''' </summary>
    Public Enum enFirmwarePlatform

        NotDefined = -1
        Unknown = 0
        BasicSFamily = 1
        LogicDriveFamily = 2
        '
        ' >> Be sure that you adapt the configuration of the DBMS
        '
    End Enum

    Public Enum enFirmwareMemoryMap
        ParameterBlock = 0
        FlashDefinitionBlock = 1
    End Enum
    ''' <summary>
    ''' Which side a parameter set detail of a data-row relation holds (its MappingType, the
    ''' enPCFWRelationtype code).
    ''' </summary>
    Public Enum enMappingtype
        PCParameter = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
        FWParameter = enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
    End Enum
End Namespace
