Namespace GarroVik.Communication
''' <summary>
''' Enumeration if supported firmware family.
''' </summary>
  Public Enum enFirmwareFamily As Integer
    ''' <summary>
    ''' Unknown (0) is the default of an unassigned field; NotDefined is the separate -1.
    ''' </summary>
    NotDefined = -1
    Unknown = 0
    BasicSFamily = 1
    LOGICdriveFamily = 2
    LOGICdrive2_0Family = 3
  End Enum
End Namespace
