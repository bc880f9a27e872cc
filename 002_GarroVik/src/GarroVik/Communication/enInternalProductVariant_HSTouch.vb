Namespace GarroVik.Communication
''' <summary>
''' Defines the product variants of hstouch which are currently supported by the procon.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductVariant_HSTouch As Integer
  ''' <summary>
  ''' Values match STANDARD (0) and TOUCH_UI (1) in enInternalProductVariant, so an Integer cast
  ''' carries over.
  ''' </summary>
  STANDARD = 0
  'fuer Lift HS
  TOUCH_UI = 1
End Enum
End Namespace
