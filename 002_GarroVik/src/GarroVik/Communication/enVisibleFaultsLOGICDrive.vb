Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Garrovik.Communication
''' <summary>
''' Values below 1000 equal the number in the display code, for example FLT_VIS_WEDDING = 80 is
''' shown as C 80. Values from 1000 up are text-only displays with no code number.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enVisibleFaultsLOGICDrive
   ''' <summary>
   ''' Overtemperature in the electronic device. 
   ''' LED display"ÄÄ" after POR
   ''' </summary>
   <DescriptionStringAttributeDescriptor("cool/hot")> _
  FLT_VIS_HOT = 1000

   ''' <summary>
   ''' Data transfer error between power supply and drive. 
   ''' LED display"PAr" after POR
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" PAr")> _
   FLT_VIS_PAR = 1001

   ''' <summary>
   ''' Supply voltage is too low
   ''' LED display"SPLY" after POR
   ''' </summary>
   <DescriptionStringAttributeDescriptor("SPLY")> _
   FLT_VIS_SPLY_UNDERVOLTAGE = 1002

   ''' <summary>
   ''' Overvoltage in main circuitry
   ''' LED display: C 67
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 67")> _
   FLT_VIS_SPLY_OVERVOLTAGE = 67

   ''' <summary>
   ''' Incorrect combination of power supply and drive.
   ''' LED display: C 63
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 63")> _
   FLT_VIS_SPLY_TOPOLOGY = 63

   ''' <summary>
   ''' Drive does not belong to the selected configuration
   ''' LED display: C 64
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 64")> _
   FLT_VIS_SPLY_COPYPROT = 64

   ''' <summary>
   ''' Drive is connected to the wrong HSbus
   ''' LED display: C 66
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 66")> _
   FLT_VIS_HOTPLUG = enFaultEntryFaultNumberDiagLOGICDrive.FLT_HOTPLUG_ERROR

   ''' <summary>
   ''' Configuration error when setting up the drive control
   ''' LED display: C 80
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 80")> _
  FLT_VIS_WEDDING = 80

   ''' <summary>
   ''' svc = CON is displayed for 1 second at controller startup on LOGICdrive system.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Con")> _
   FLT_VIS_CON = 1003

   ''' <summary>
   ''' svc = buSY is displayed at controller startup on 2-slave system.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" buSY")> _
   FLT_VIS_BUSY = 1004

   ''' <summary>
   ''' in Service center mode = ISP "In System Programming" = Downloader mode
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" ISP")> _
   FLT_VIS_ISP = 1005

   ''' <summary>
   ''' Column still moving inspite of inverted current during programmed idle time
   ''' LED display: C 70
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 70")> _
   FLT_VIS_ANTIPINCH = enFaultEntryFaultNumberDiagLOGICDrive.FLT_STRAIN_GAUGE_ERROR

   ''' <summary>
   ''' Maximum inactivity time when column is automatically moving exceeded
   ''' LED display: C 10
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 10")> _
   FLT_VIS_MOTION_TIMEOUT = 10

   ''' <summary>
   ''' LED display: C 15
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 15")> _
   FLT_VIS_MOTSAFETY_SPEED = 15

   ''' <summary>
   ''' LED display: C 40
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 40")> _
   FLT_VIS_POSITION_INVALID = enFaultEntryFaultNumberDiagLOGICDrive.FLT_POSITION_INVALID_ERROR

   ''' <summary>
   ''' LED display: C 45
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 45")> _
   FLT_VIS_MOTSAFETY_CURRENT = 45

   ''' <summary>
   ''' LED display: C 55
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 55")> _
   FLT_VIS_MOTSAFETY_POSITION = 55

   ''' <summary>
   ''' LED display: C 68
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 68")> _
   FLT_VIS_SPLY_OVERCURRENT = 68

   ''' <summary>
   ''' LED display: C 69
   ''' </summary>
   <DescriptionStringAttributeDescriptor("C 69")> _
   FLT_VIS_KB_REF = 69

   ''' <summary>
   ''' A general internal error occured. Shut down power supply to reset error.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Int")> _
  FLT_VIS_INT = 1006

   ''' <summary>
   ''' A general internal error occured. Shut down power supply to reset error.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Int")> _
  FLT_VIS_DRIVING_RANGE_OVERRUN = 1007

   ''' <summary>
   ''' A general internal error occured. Shut down power supply to reset error.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Int")> _
  FLT_VIS_WATCHDOG = 1008

   ''' <summary>
   ''' A general internal error occured. Shut down power supply to reset error.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Int")> _
  FLT_VIS_ENABLE_TIMEOUT = 1009

   ''' <summary>
   ''' A general internal error occured. Shut down power supply to reset error.
   ''' </summary>
   <DescriptionStringAttributeDescriptor(" Int")> _
  FLT_VIS_INT_TAKE_POS_LOST = 1010

End Enum
End Namespace
