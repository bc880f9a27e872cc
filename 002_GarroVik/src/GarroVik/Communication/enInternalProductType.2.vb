Imports System.ComponentModel
Imports System.Runtime.InteropServices


Namespace Garrovik.Communication
''' <summary>
''' ComVisible exposes this type to COM clients, which work with the numeric values, so existing
''' values must not change.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<ComVisible(True)>
Public Enum enInternalProductType

   ''' <summary>-1 means the device type is not defined in this application.</summary>
   NotDefined = -1

   ''' <summary>
   ''' Device type could not be determined or no device yet (DO NOT USE in new software!)
   ''' This value is deprecated in the new firmware (2.0+)!
   ''' </summary>
   UNKNOWN = 0

#Region "Basic Product Family"
   BasicS = 1
   CBCSUSPA = 2
   COMPACT_3 = 3
   COMPACT_2 = 4
   CBCKB = 5
   SMART_2 = 6
   LOGICDRIVE = 7
   LOGICDRIVE_KB = 8
   SMART_NEO = 9
   SMART_NEO_PRO = 10
   'These are deprecated! Use the "normal" product type, since it is determined from the HW now
   SMART_NEO_V2 = 11
   SMART_NEO_PRO_V2 = 12      'Probably is the same.
#End Region

#Region "newer Products after Basic family"
   LOGICDRIVE2_0 = 13
#End Region

#Region "LOGICdrive 2.x Family + Liberty begin with number 0x100"

   ''' <summary>
   ''' N/A for VX1 (Flex/Zirkon)
   ''' </summary>
   Flex_C = &H101   'manufacturer name: LIPOWSKY! (LIN)

   ''' <summary>
   ''' N/A for VX1 (Flex/Zirkon)
   ''' </summary>
   Flex_LAZ = &H102

   ''' <summary>
   ''' N/A for VX1 (Flex/Zirkon)
   ''' </summary>
   Flex_B = &H103

   ''' <summary>
   ''' LIBERTY is &amp;H106 (262). &amp;H104 and &amp;H105 have no member, so either value read from
   ''' a device is not a named product.
   ''' </summary>
   LIBERTY = &H106

   ''' <summary>
   ''' N/A for VX1 (Flex/Zirkon)
   ''' </summary>
   SIMPLICITYframe = &H107

#End Region

End Enum
End Namespace
