Namespace GarroVik.Communication
''' <summary>
''' Defines the product variants of compact which are currently supported by the procon.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductVariant_COMPACT As Integer
  ''' <summary>
  ''' Values match the same-named members of enInternalProductVariant, including COMPACT_SINGLE_HALL
  ''' at 3.
  ''' </summary>
  STANDARD = 0
  COMPACT_ECO = 1
  COMPACT_ECO_PLUS = 2
  COMPACT_SINGLE_HALL = 3
End Enum
End Namespace
