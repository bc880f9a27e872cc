Namespace Garrovik.Communication
''' <summary>
''' Unknown is 0, so an unset field of this type reads as Unknown. NotDefined (-1) is a separate
''' value.
''' </summary>
Public Enum enFirmwareFamily

   ''' <summary>-1 means the firmwarefamily is not defined in this application.</summary>
   NotDefined = -1

   ''' <summary>The firmwarefamily could not be determined or no device is connected.</summary>
   Unknown = 0

   ''' <summary>V2.x or V3.x of Compact, Smart, cbcRENLATIX.</summary>
   BasicSFamily = 1

   ''' <summary>The first generation of logicDRIVE.</summary>
   LOGICdriveFamily = 2

   ''' <summary>The second generation of logicDRIVE / LIBERTY.</summary>
   'true value is  'LOGICdrive 2.x or higher'
   LOGICdrive2_0Family = 3

   ''' <summary>A family 012 (GarroVik.Core) names; not in any
   ''' 002 source, so the value is chosen and distinct from the families above.</summary>
   ControlBox_HiAl_2 = 9106
End Enum
End Namespace
