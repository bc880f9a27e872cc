Namespace Utilities
''' <summary> Different classes and value to make empty selection possible</summary>
Public Enum  enParameterStructureType
    NotDefined = -1 
    ''' <summary>
    ''' Unknown gets 0, one after NotDefined, so it is the default value.
    ''' </summary>
    Unknown
    MultiPS
    FWInterlock
End Enum
End Namespace
