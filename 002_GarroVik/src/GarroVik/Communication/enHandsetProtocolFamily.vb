' Names handset protocol kinds with fixed values, so a zero-initialized field reads as UNKNOWN.
Namespace GarroVik.Communication

  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
  Public Enum enHandsetProtocolFamily As Integer
    UNKNOWN = 0
    PARALLEL = 1
    SERIAL_115K = 2
  End Enum
End Namespace
