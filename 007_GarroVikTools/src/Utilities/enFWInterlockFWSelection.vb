Namespace Utilities
''' <summary> All possible firmware types defined for local parameter settings</summary>
Public Enum enFWInterlockFWSelection
    ''' <summary>
    ''' There is no empty value here; ActualFW is 0 and therefore the default.
    ''' </summary>
    ActualFW
    BaseFW
    EndPointFW
    CurrentLocalParameterFW
    DefinedLocalParameterFW
End Enum
End Namespace
