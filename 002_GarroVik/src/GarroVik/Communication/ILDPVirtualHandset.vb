' Defines the commands a virtual handset adds on top of IVirtualHandset, where each Send member
' issues one simulated key press or device command and returns an SCommunicationError for the
' caller to check. Most movement members pick a single motor group through an optional integer
' that defaults to 0. The MotGrpComb variants instead take IVirtualHandset.enumMotorGroup flags,
' so several groups move in one command. Target positions are pulses held in a Short, which limits
' them to -32768..32767.
Imports System.ComponentModel
Namespace GarroVik.Communication
''' <summary>
''' interface class for a virtual handset using DORTERIO protocol
''' </summary>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface ILDPVirtualHandset
    Inherits IVirtualHandset

    ''' <summary>
    ''' Direction of an automatic movement
    ''' </summary>
    Enum enMoveDirection As Integer
        ''' <summary>
        ''' UPWARDS is fixed at 0, so an unset enMoveDirection variable means upwards.
        ''' </summary>
        UPWARDS = 0
        DOWNWARDS = 1
    End Enum

#Region "Properties"
    Property DisplayDigits As Integer
    ReadOnly Property ProtocolSerial As Boolean
#End Region

#Region "Send Virtual Key Commands"
    Function SendMoveUpCmd(Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendMoveDownCmd(Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    ''' <summary>
    ''' Flags may be combined, for example MotorGroup1 Or MotorGroup3 gives 1 Or 4 = 5, which
    ''' selects both groups in one command.
    ''' </summary>
    Function SendMoveMotGrpCombUpCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As SCommunicationError
    Function SendMoveMotGrpCombDownCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As SCommunicationError
    ''' <summary>
    ''' The memo-position commands come in plain, double-click and automatic forms, and each
    ''' defaults to memo position 0 when no argument is given.
    ''' </summary>
    Function SendMoveToMemoPos(Optional ByVal iMemoPos As Integer = 0) As SCommunicationError
    Function SendMoveToMemoPosDoubleClick(Optional ByVal iMemoPos As Integer = 0) As SCommunicationError
    Function SendMoveToMemoPosAutomatic(Optional ByVal iMemoPos As Integer = 0) As SCommunicationError
    Function SendMoveToPosition(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendMoveToPositionDoubleClick(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    ''' <summary>
    ''' This overload and the next differ only in the type of the first argument, a direction here
    ''' and a pulse position there, so the argument's type decides which one runs.
    ''' </summary>
    Function SendMoveToPositionAutomatic(ByVal oDirection As enMoveDirection, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendMoveToPositionAutomatic(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendSaveMemoCmd(Optional ByVal iMemoNumber As Integer = 0) As SCommunicationError
    Function SendSetMemoPosition(ByVal iPositionInPulses As Short, ByVal iMemoNumber As Integer, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    ''' <summary>
    ''' Both arguments are optional, so a call with no arguments passes True for motor group 0.
    ''' </summary>
    Function SendSetContainerShelfStop(Optional ByVal bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendSetContainerShelfStopToPosition(ByVal iPositionInPulses As Short, Optional ByVal bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
    Function SendForceDisplayUpdate() As SCommunicationError
    ''' <summary>
    ''' Takes a raw byte array instead of typed arguments, so its layout is left to the implementing
    ''' class.
    ''' </summary>
    Function SendMultiButtons(ByVal bSend() As Byte) As SCommunicationError
    Function SendSKey() As SCommunicationError
    Function SendSKeyLong() As SCommunicationError
    Function SendStopMovement() As SCommunicationError
    Function SendMoveToPositionSimplicityDoubleClick(ByVal sMoveToHead As Short, ByVal sMoveToLeg As Short) As SCommunicationError
    Function SendHeatingChannelOff(ByVal iHeatingChannel As Integer) As SCommunicationError
    ''' <summary>
    ''' The intensity and period arguments of the heating and massage commands are single bytes,
    ''' which limits them to 0..255.
    ''' </summary>
    Function SendHeatingChannelStart(ByVal iHeatingChannel As Integer, ByVal bIntensity As Byte) As SCommunicationError
    Function SendHeatAllOff() As SCommunicationError
    Function SendMassageIntensity(ByVal iMassageChannel As Integer, ByVal bIntensity As Byte) As SCommunicationError
    Function SendMassageAllOff() As SCommunicationError
    Function SendMassageProgramStartPeriod(ByVal iMassageChannel As Integer, ByVal bPeriodDuration As Byte) As SCommunicationError
    Function SendMassageProgramStartPeriodLiberty(ByVal iMassageChannel As Integer, ByVal bPeriodDuration As Byte) As SCommunicationError
    Function SendS0Command() As SCommunicationError
    Function SendForceResetMovement() As SCommunicationError
    Function SendLightOn() As SCommunicationError
    Function SendLightOff() As SCommunicationError
    Function SendDirectMenuAcces(ByVal bMenuLevel As Byte, ByVal bMenuItem As Byte) As SCommunicationError
#End Region

End Interface
End Namespace
