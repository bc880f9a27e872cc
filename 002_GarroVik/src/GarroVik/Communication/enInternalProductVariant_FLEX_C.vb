Namespace GarroVik.Communication
''' <summary>
''' Defines the product variants of flex_c which are currently supported by the procon.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductVariant_Flex_C As Integer
  ''' <summary>
  ''' Values match FLEXC_TP (1) and FLEXC_MERCURY (2) in enInternalProductVariant, so an Integer
  ''' cast carries over.
  ''' </summary>
  STANDARD = 0
  FLEXC_TP = 1
  FLEXC_MERCURY = 2
End Enum
End Namespace
