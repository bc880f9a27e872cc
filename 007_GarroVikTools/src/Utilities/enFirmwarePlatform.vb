Namespace Utilities
''' <summary> All possible firmware platforms and value to make empty selection possible</summary>
Public Enum enFirmwarePlatform
    NotDefined = -1
    ''' <summary>
    ''' Unknown gets 0, so an unassigned enFirmwarePlatform is Unknown, not NotDefined.
    ''' </summary>
    Unknown  
    BasicSFamily  
    LogicDriveFamily
End Enum
End Namespace
