Namespace GarroVik.Communication
''' <summary>
''' Defines the product variants of cbckb which are currently supported by the procon.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductVariant_CBCKB As Integer
  ''' <summary>
  ''' Values match the same-named members of enInternalProductVariant, so an Integer cast carries
  ''' over between them.
  ''' </summary>
  STANDARD = 0
  CBCKB_ECO = 1
  CBCKB_ECO_PLUS = 2
End Enum
End Namespace
