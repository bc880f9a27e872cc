' Lists the faults a drive can show and pairs each with its display text through the
' FaultDescription attribute. Members shown as "C nn" take the value nn itself. Text-only faults
' such as "PAr", "SPLY" and "Int" are numbered from 1000 upward, which keeps them apart from the
' numeric fault codes.
Imports System.ComponentModel

Namespace GarroVik.Communication

  ''' <summary>
  ''' Visible faults for LIN Drive New
  ''' </summary>
  ''' <remarks></remarks>
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
  Public Enum enVisibleFaultsLOGICDrive

    ''' <summary>
    ''' Text-only faults run in sequence from 1000 to 1010. This keeps them above the "C nn" codes,
    ''' the largest of which is 80.
    ''' </summary>
    <FaultDescription("cool/hot")>
    FLT_VIS_HOT = 1000
    <FaultDescription(" PAr")>
    FLT_VIS_PAR = 1001
    <FaultDescription("SPLY")>
    FLT_VIS_SPLY_UNDERVOLTAGE = 1002
    ''' <summary>
    ''' The value matches the digits in the text: 67 is shown as "C 67". Keep the two in step when
    ''' adding a code.
    ''' </summary>
    <FaultDescription("C 67")>
    FLT_VIS_SPLY_OVERVOLTAGE = 67
    <FaultDescription("C 63")>
    FLT_VIS_SPLY_TOPOLOGY = 63
    <FaultDescription("C 64")>
    FLT_VIS_SPLY_COPYPROT = 64
    <FaultDescription("C 66")>
    FLT_VIS_HOTPLUG = 66
    <FaultDescription("C 80")>
    FLT_VIS_WEDDING = 80
    <FaultDescription(" Con")>
    FLT_VIS_CON = 1003
    <FaultDescription(" buSY")>
    FLT_VIS_BUSY = 1004
    <FaultDescription(" ISP")>
    FLT_VIS_ISP = 1005
    <FaultDescription("C 70")>
    FLT_VIS_ANTIPINCH = 70
    <FaultDescription("C 10")>
    FLT_VIS_MOTION_TIMEOUT = 10
    <FaultDescription("C 15")>
    FLT_VIS_MOTSAFETY_SPEED = 15
    <FaultDescription("C 40")>
    FLT_VIS_POSITION_INVALID = 40
    <FaultDescription("C 45")>
    FLT_VIS_MOTSAFETY_CURRENT = 45
    <FaultDescription("C 55")>
    FLT_VIS_MOTSAFETY_POSITION = 55
    <FaultDescription("C 68")>
    FLT_VIS_SPLY_OVERCURRENT = 68
    <FaultDescription("C 69")>
    FLT_VIS_KB_REF = 69
    ''' <summary>
    ''' Five members, valued 1006 to 1010, all share the text " Int". Looking up a member from that
    ''' text alone cannot tell them apart.
    ''' </summary>
    <FaultDescription(" Int")>
    FLT_VIS_INT = 1006
    <FaultDescription(" Int")>
    FLT_VIS_DRIVING_RANGE_OVERRUN = 1007
    <FaultDescription(" Int")>
    FLT_VIS_WATCHDOG = 1008
    <FaultDescription(" Int")>
    FLT_VIS_ENABLE_TIMEOUT = 1009
    <FaultDescription(" Int")>
    FLT_VIS_INT_TAKE_POS_LOST = 1010


  End Enum

End Namespace
